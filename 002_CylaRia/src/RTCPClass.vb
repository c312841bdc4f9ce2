''' <summary>
''' Decodes RTCP source-description (SDES) reports, goodbye (BYE) reports and compound RTCP packets
''' from captured UDP payloads into element objects with readable ToString output. It also builds a
''' synthetic SDES packet for logging, and keeps a list of RTP audio byte items that merges runs of
''' the same codec. RTCPDecode passes the UDP payload to RTCPDecodeSender. That method walks each
''' RTCP sub-packet, copies it into its own buffer and calls the matching Populate, which reads
''' offsets from zero. Only elements whose Populate returns True reach the RTCPMessageClass. The
''' audio classes share no state with the RTCP classes.
''' </summary>
Public Class RTCPSourceDescription
    Inherits RTCPMessageElementClass
    ''' <summary>
    ''' Holds one SDES chunk: a source identifier followed by its decoded items.
    ''' </summary>
    Public Class RTCPSourceDescriptionChunk
        Public Class SDES
            Public Enum SDESType
                CNAME = 1 'end point identifier
                NAME = 2 'user name
                EMAIL = 3 'email address
                PHONE = 4 'phone number
                LOC = 5 'geographic user location
                TOOL = 6 'name of application or tool
                NOTE = 7 'notice/status
                PRIV = 8 'private extensions
            End Enum
            ''' <summary>
            ''' The default of 0 matches none of the named item types; the constructor always
            ''' overwrites it.
            ''' </summary>
            Public Property Type As SDESType = 0
            Public Property Text As String = String.Empty
            Public Sub New(ByVal iType As SDESType, ByVal sText As String)
                Me.Type = iType
                Me.Text = sText
            End Sub
            ''' <summary>
            ''' Renders the item in packet-analyser style, for example CNAME="host", or CNAME= when
            ''' the text is empty.
            ''' </summary>
            Public Overrides Function ToString() As String
                '  Time	Protocol	Length	Info
                '  53 6.803081	RTCP	79	Source description : CNAME="acano", TOOL="Acano v1.5"

                Try
                    If Me.Text.Length = 0 Then
                        Return Me.Type.ToString & "="
                    Else
                        Return Me.Type.ToString & "=" & Chr(34) & Me.Text & Chr(34)
                    End If

                Catch ex As Exception
                    Main.hLog.LogNormal("RTCPSourceDescriptionChunk.SDES.ToString Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
                    Throw
                End Try

            End Function
        End Class
        ''' <summary>
        ''' Filled big-endian from the four bytes that open the chunk; ToString does not print it.
        ''' </summary>
        Public Property SSRC As UInteger = 0
        ''' <summary>
        ''' Items in the order they appear in the chunk; Populate appends to it, so one chunk object
        ''' is never reused across packets.
        ''' </summary>
        Public SDESItems As New List(Of SDES)
        ''' <summary>
        ''' Joins the item strings with ", " and returns an empty string for a chunk with no items.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim sResult As String = String.Empty

            Try
                sResult = String.Empty
                If Me.SDESItems.Count > 0 Then
                    Dim bFirst As Boolean = True

                    For Each mItem In Me.SDESItems
                        If bFirst Then
                            bFirst = False
                            sResult &= mItem.ToString
                        Else
                            sResult &= ", " & mItem.ToString
                        End If
                    Next

                End If
                Return sResult
            Catch ex As Exception
                Main.hLog.LogNormal("RTCPSourceDescription.RTCPSourceDescriptionChunk.ToString Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
                Throw
            End Try

        End Function
    End Class
    ''' <summary>
    ''' One entry per chunk read by Populate, including a chunk whose item loop ended early; entries
    ''' added before a failure stay in the list.
    ''' </summary>
    Public Chunks As New List(Of RTCPSourceDescriptionChunk)
    ''' <summary>
    ''' Expects a buffer that starts at the RTCP header of a single SDES report, as RTCPDecodeSender
    ''' copies it. Returns False when the header is invalid or parsing throws.
    ''' </summary>
    Public Function Populate(ByVal oBody As Byte()) As Boolean
        Dim iCommonLength As Integer = 0
        Try
            '  Source description
            '  
            '       0                   1                   2                   3
            '       0 1 2 3 4 5 6 7 8 9 0 1 2 3 4 5 6 7 8 9 0 1 2 3 4 5 6 7 8 9 0 1
            '      +-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+-+
            '      |V=2|P|    SC   |  PT=SDES=202  |             length            |
            '      +=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+
            'chunk  |                          SSRC/CSRC_1                          |
            '  1    +=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+
            '       |                           SDES items                          |
            '       |                              ...                              |
            '       +=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+
            'chunk  |                          SSRC/CSRC_2                          |
            '  2    +=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+
            '       |                           SDES items                          |
            '       |                              ...                              |
            '       +=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+=+
            '
            '      Values (V, P, RC, PT, length, SSRC, NTP/RTP timestamps, etc.) are in
            '      network byte order.

            If oBody Is Nothing OrElse oBody.Length = 0 Then Return False

            ' Because iCommonLength is still zero here, this requires at least the 4-byte common
            ' header.
            If oBody.Length < iCommonLength + 4 Then Return False

            ' Keeps the top two bits; a value of 128 (binary 10 in those bits) is RTCP version 2.
            Dim iV As Integer = oBody(iCommonLength + 0) And 192   '  0xc0
            ' The low five bits give the chunk count; a first byte of 0x81 yields 1.
            Dim iSC As Integer = oBody(iCommonLength + 0) And 31   '  0x1f
            Dim iPT As Integer = oBody(iCommonLength + 1)
            ' The length field counts 32-bit words minus one, so bytes 0x00 0x06 give (6 + 1) * 4
            ' = 28 bytes for the whole report.
            Dim iReportLength As Integer = (oBody(iCommonLength + 2) * &H100 + oBody(iCommonLength + 3) + 1) * 4

            If iV <> 128 Then Return False
            ' The full declared report must be present before any chunk is read.
            If oBody.Length < iCommonLength + iReportLength Then Return False
            ' Moves past the 4-byte header to the first chunk.
            iCommonLength = 4
            For i As Integer = 1 To iSC
                Dim oChunk As New RTCPSourceDescriptionChunk
                ' Needs the 4 identifier bytes plus at least one more byte for an item type;
                ' otherwise the whole parse fails.
                If iCommonLength + 4 >= oBody.Length Then Return False
                ' The arithmetic is done in Double because of the ^ operator, then converted to
                ' UInteger on assignment.
                oChunk.SSRC = oBody(iCommonLength + 0) * 256 ^ 3 + oBody(iCommonLength + 1) * 256 ^ 2 + oBody(iCommonLength + 2) * 256 + oBody(iCommonLength + 3)
                iCommonLength += 4
                While iCommonLength < oBody.Length
                    Dim iItemType As Integer = oBody(iCommonLength + 0)
                    ' Item type 0 is the terminator that ends this chunk's item list.
                    If iItemType = 0 Then '  End of SDES items, as CertifiedSTUN can provide trash in the cell.
                        ' Skip the null item and pad to the next 32-bit boundary.
                        iCommonLength = ((iCommonLength + 4) \ 4) * 4
                        Exit While
                    End If
                    ' An item needs both its type byte and its length byte; a missing length byte
                    ' throws, and the catch turns that into False.
                    If iCommonLength + 1 >= oBody.Length Then Throw New ArgumentException("CORRUPTED PACKET")
                    ' Item text length is a single byte, so an item holds at most 255 characters.
                    Dim iItemLength As Integer = oBody(iCommonLength + 1)

                    ' Throws when the declared item length runs past the buffer; the catch below
                    ' reports this as a failed parse.
                    If (iCommonLength + (iItemLength)) > oBody.Length Then Throw New ArgumentException("ITEM DOES NOT FIT.")

                    Select Case iItemType
                        Case 0 '  End of SDES items
                            Exit While
                        Case RTCPSourceDescriptionChunk.SDES.SDESType.CNAME
                            ' Each text item is decoded as ASCII from the bytes after its 2-byte
                            ' type/length header and trimmed of surrounding whitespace.
                            Dim sItem As String = New System.Text.ASCIIEncoding().GetString(oBody, (iCommonLength + 2), (iItemLength)).Trim()
                            oChunk.SDESItems.Add(New RTCPSourceDescriptionChunk.SDES(RTCPSourceDescriptionChunk.SDES.SDESType.CNAME, sItem))
                        Case RTCPSourceDescriptionChunk.SDES.SDESType.NAME
                            Dim sItem As String = New System.Text.ASCIIEncoding().GetString(oBody, (iCommonLength + 2), (iItemLength)).Trim()
                            oChunk.SDESItems.Add(New RTCPSourceDescriptionChunk.SDES(RTCPSourceDescriptionChunk.SDES.SDESType.NAME, sItem))
                        Case RTCPSourceDescriptionChunk.SDES.SDESType.EMAIL
                            Dim sItem As String = New System.Text.ASCIIEncoding().GetString(oBody, (iCommonLength + 2), (iItemLength)).Trim()
                            oChunk.SDESItems.Add(New RTCPSourceDescriptionChunk.SDES(RTCPSourceDescriptionChunk.SDES.SDESType.EMAIL, sItem))
                        Case RTCPSourceDescriptionChunk.SDES.SDESType.PHONE
                            Dim sItem As String = New System.Text.ASCIIEncoding().GetString(oBody, (iCommonLength + 2), (iItemLength)).Trim()
                            ' A phone item whose text contains this marker is dropped, although
                            ' the offset still advances past it.
                            If sItem.Contains("») this should not happen()") Then Exit Select
                            oChunk.SDESItems.Add(New RTCPSourceDescriptionChunk.SDES(RTCPSourceDescriptionChunk.SDES.SDESType.PHONE, sItem))
                        Case RTCPSourceDescriptionChunk.SDES.SDESType.LOC
                            Dim sItem As String = New System.Text.ASCIIEncoding().GetString(oBody, (iCommonLength + 2), (iItemLength)).Trim()
                            oChunk.SDESItems.Add(New RTCPSourceDescriptionChunk.SDES(RTCPSourceDescriptionChunk.SDES.SDESType.LOC, sItem))
                        Case RTCPSourceDescriptionChunk.SDES.SDESType.TOOL
                            ' TOOL text also has every double quote and every » character removed,
                            ' so the quoting added by ToString is not doubled.
                            Dim sItem As String = New System.Text.ASCIIEncoding().GetString(oBody, (iCommonLength + 2), (iItemLength)).Trim().Replace("" & Chr(34), "").Replace("»", "")
                            oChunk.SDESItems.Add(New RTCPSourceDescriptionChunk.SDES(RTCPSourceDescriptionChunk.SDES.SDESType.TOOL, sItem))
                        Case RTCPSourceDescriptionChunk.SDES.SDESType.NOTE
                            Dim sItem As String = New System.Text.ASCIIEncoding().GetString(oBody, (iCommonLength + 2), (iItemLength)).Trim()
                            oChunk.SDESItems.Add(New RTCPSourceDescriptionChunk.SDES(RTCPSourceDescriptionChunk.SDES.SDESType.NOTE, sItem))
                        Case RTCPSourceDescriptionChunk.SDES.SDESType.PRIV
                            Dim sItem As String = New System.Text.ASCIIEncoding().GetString(oBody, (iCommonLength + 2), (iItemLength)).Trim()
                            oChunk.SDESItems.Add(New RTCPSourceDescriptionChunk.SDES(RTCPSourceDescriptionChunk.SDES.SDESType.PRIV, sItem))
                        ' An unrecognised item type ends this chunk without realigning, so the
                        ' next chunk starts at the unknown item's offset.
                        Case Else
                            Exit While
                    End Select
                    ' Advances past the 2 header bytes and the text; a CNAME of length 5 at offset
                    ' 8 moves the offset to 15.
                    iCommonLength += iItemLength + 2
                End While
                ' The chunk is kept even when its loop stopped at an unknown type or at the end of
                ' the buffer.
                Chunks.Add(oChunk)

            Next

            Return True

        Catch ex As Exception
            ' Parsing exceptions, including the two ArgumentExceptions above, are logged here and
            ' reported as False rather than rethrown.
            Main.hLog.LogNormal("RTCPSourceDescription.Populate Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Prefixes the chunk texts with a fixed label and joins them with ", "; with no chunks only
    ''' the label remains.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sResult As String = String.Empty

        Try
            sResult = "RTCP - Source description: "
            If Me.Chunks.Count > 0 Then
                sResult &= " ["
                Dim bFirst As Boolean = True
                For Each mChunk In Me.Chunks
                    If bFirst Then
                        bFirst = False
                        sResult &= mChunk.ToString
                    Else
                        sResult &= ", " & mChunk.ToString
                    End If
                Next
            End If
            Return sResult

        Catch ex As Exception
            Main.hLog.LogNormal("RTCPSourceDescription.ToString Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try

    End Function
End Class
''' <summary>
''' Holds the first source identifier and the optional reason text of an RTCP BYE report.
''' </summary>
Public Class RTCPGoodbyeClass
    Inherits RTCPMessageElementClass
    Public Property Identifier As UInteger = 0
    Public Property Text As String = String.Empty
    ''' <summary>
    ''' Reads the header, the identifier in bytes 4 to 7, then a one-byte reason length at byte 8
    ''' and that many ASCII bytes from byte 9. A buffer too short for any stage returns False and
    ''' leaves earlier fields already set.
    ''' </summary>
    Public Function Populate(ByVal oBody As Byte()) As Boolean
        Try
            If oBody Is Nothing OrElse oBody.Length = 0 Then Return False

            If oBody.Length < 4 Then Return False

            Dim iV As Integer = oBody(0) And 192   '  0xc0
            Dim iIC As Integer = oBody(0) And 31   '  0x1f
            Dim iPT As Integer = oBody(1)
            Dim iReportLength As Integer = (oBody(2) * &H100 + oBody(3) + 1) * 4

            If iV <> 128 Then Return False
            ' The whole declared report must fit in the buffer, as the SDES parser also requires.
            If oBody.Length < iReportLength Then Return False

            If oBody.Length < 4 + 4 Then Return False
            ' Only the identifier right after the header is read; the source count in iIC does not
            ' drive a loop.
            Me.Identifier = oBody(4) * 256 ^ 3 + oBody(5) * 256 ^ 2 + oBody(6) * 256 + oBody(7)

            If oBody.Length < 4 + 4 + 1 Then Return False
            Dim iLength As Integer = oBody(8)
            ' A reason length of 12 needs at least 4 + 4 + 1 + 12 = 21 bytes.
            If oBody.Length < 4 + 4 + 1 + iLength Then Return False
            Me.Text = New System.Text.ASCIIEncoding().GetString(oBody, 9, iLength)

            Return True
        Catch ex As Exception
            Main.hLog.LogNormal("RTCPGoodbyeClass.Populate Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Return False
        End Try

    End Function
    Public Overrides Function ToString() As String
        Dim sResult As String = String.Empty

        Try

            sResult = "RTCP - GoodBye: " & Me.Identifier.ToString & ": " & Me.Text
            Return sResult
        Catch ex As Exception
            Main.hLog.LogNormal("RTCPGoodbyeClass.ToString Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try

    End Function
End Class
''' <summary>
''' Wraps all elements decoded from one UDP payload, in packet order.
''' </summary>
Public Class RTCPMessageClass
    Inherits DecodedMessageClass

    ''' <summary>
    ''' Starts as an empty array, so ToString on a fresh instance returns an empty string.
    ''' </summary>
    Public Elements As RTCPMessageElementClass() = {}
    ''' <summary>
    ''' Puts "RTCP: " before the first element and joins the rest with tab characters, then trims
    ''' the ends.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sResult As String = String.Empty

        Try
            Dim bFirst As Boolean = True
            For Each mElement In Me.Elements
                If bFirst Then
                    bFirst = False
                    sResult &= "RTCP: " & mElement.ToString
                Else
                    sResult &= vbTab & mElement.ToString
                End If
            Next

            Return sResult.Trim
        Catch ex As Exception
            Main.hLog.LogNormal("RTCPMessageClass.ToString Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try

    End Function

End Class
Public Module RTCPModule
    ''' <summary>
    ''' Returns Nothing for a null packet, for a payload that is not valid RTCP, or on any
    ''' exception. Otherwise it returns the decoded message.
    ''' </summary>
    Public Function RTCPDecode(ByVal Packet As PacketDotNet.UdpPacket) As DecodedMessageClass
        Dim mReturn As DecodedMessageClass = Nothing
        Try
            If Packet Is Nothing Then Return Nothing


            mReturn = RTCPDecodeSender(Packet)
            If mReturn IsNot Nothing Then Return mReturn


            Return Nothing


        Catch ex As Exception
            Main.hLog.LogNormal("RTCPModule.RTCPDecode Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Walks a compound RTCP payload sub-packet by sub-packet, using each header's length to find
    ''' the next one.
    ''' </summary>
    Private Function RTCPDecodeSender(ByVal oPacket As PacketDotNet.UdpPacket) As RTCPMessageClass
        Dim iCommonLength As Integer = 0
        Dim elements As New List(Of RTCPMessageElementClass)
        Dim mReturn As RTCPMessageClass = Nothing
        Try
            '     Decode message has correct format. If not, return nothing.
            '     This method will be called first.
            If oPacket Is Nothing Then Return Nothing
            ' Keeps looping while at least one more 4-byte header fits; trailing bytes shorter
            ' than a header are ignored.
            While oPacket.PayloadData.Length >= iCommonLength + 4
                Dim iV As Integer = oPacket.PayloadData(iCommonLength + 0) And 192   '  0xc0
                Dim iIC As Integer = oPacket.PayloadData(iCommonLength + 0) And 31   '  0x1f
                Dim iPT As Integer = oPacket.PayloadData(iCommonLength + 1)
                Dim iReportLength As Integer = (oPacket.PayloadData(iCommonLength + 2) * &H100 + oPacket.PayloadData(iCommonLength + 3) + 1) * 4

                ' One bad version or overrunning length rejects the whole payload, even if earlier
                ' sub-packets decoded.
                If iV <> 128 Then Return Nothing
                If oPacket.PayloadData.Length < iCommonLength + iReportLength Then Return Nothing
                ' Payload types 200 to 203 are decoded; any other type is skipped by its declared
                ' length.
                Select Case iPT
                    Case 200
                        Dim oRTCPSenderReport As New RTCPSenderReport
                        ' Each sub-packet is copied into its own buffer so that Populate can read
                        ' from offset zero.
                        Dim oData(iReportLength - 1) As Byte
                        System.Array.ConstrainedCopy(oPacket.PayloadData, iCommonLength, oData, 0, iReportLength)
                        ' A sub-packet whose Populate returns False is dropped silently while the
                        ' walk continues.
                        If oRTCPSenderReport.Populate(oData) Then elements.Add(oRTCPSenderReport)
                    Case 201
                        Dim oRTCPReceiverReport As New RTCPReceiverReport
                        Dim oData(iReportLength - 1) As Byte
                        System.Array.ConstrainedCopy(oPacket.PayloadData, iCommonLength, oData, 0, iReportLength)
                        If oRTCPReceiverReport.Populate(oData) Then elements.Add(oRTCPReceiverReport)
                    Case 202
                        Dim oRTCPSourceDescription As New RTCPSourceDescription
                        Dim oData(iReportLength - 1) As Byte
                        System.Array.ConstrainedCopy(oPacket.PayloadData, iCommonLength, oData, 0, iReportLength)
                        If oRTCPSourceDescription.Populate(oData) Then elements.Add(oRTCPSourceDescription)
                    Case 203
                        Dim oRTCPGoodbyeClass As New RTCPGoodbyeClass
                        Dim oData(iReportLength - 1) As Byte
                        System.Array.ConstrainedCopy(oPacket.PayloadData, iCommonLength, oData, 0, iReportLength)
                        If oRTCPGoodbyeClass.Populate(oData) Then elements.Add(oRTCPGoodbyeClass)
                End Select

                ' Since the length is always at least 4 bytes, the offset strictly increases and
                ' the loop ends.
                iCommonLength += iReportLength
            End While

            ' A payload that produced no decodable element is reported as not RTCP.
            If elements.Count = 0 Then Return Nothing

            mReturn = New RTCPMessageClass
            mReturn.Elements = elements.ToArray
            ' The parent must be an IPv4 packet; any other parent makes the CType throw, and the
            ' catch returns Nothing.
            mReturn.SourceAddress = CType(oPacket.ParentPacket, PacketDotNet.IPv4Packet).SourceAddress.ToString
            mReturn.SourcePort = oPacket.SourcePort
            mReturn.DestinationAddress = CType(oPacket.ParentPacket, PacketDotNet.IPv4Packet).DestinationAddress.ToString
            mReturn.DestinationPort = oPacket.DestinationPort
            Main.hLog.LogDebug(("DecodeStunMessageClass: ") & mReturn.ToString & vbCrLf)
            Return mReturn

        Catch ex As Exception
            Main.hLog.LogNormal("RTCPModule.RTCPDecodeSender Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Builds an Ethernet/IPv4/UDP frame addressed from and to the capture device's own MAC and the
    ''' configured endpoint IP, with UDP ports 1000. Its payload is a single-chunk SDES report
    ''' carrying the machine name, a startup note and the tool version.
    ''' </summary>
    Public Function CreateLoggingPacket(ByVal mNetworkDevice As SharpPcap.ICaptureDevice) As PacketDotNet.EthernetPacket
        Try
            '     Create string
            '     Insert into ethernet packet
            Dim oPacket As New PacketDotNet.EthernetPacket(mNetworkDevice.MacAddress, mNetworkDevice.MacAddress, PacketDotNet.EthernetType.IPv4)
            Dim oIPPacket As New PacketDotNet.IPv4Packet(System.Net.IPAddress.Parse(Main.oMachineMonitor.SIPRECEndpointIPAddress), System.Net.IPAddress.Parse(Main.oMachineMonitor.SIPRECEndpointIPAddress))
            Dim oUDPPacket As New PacketDotNet.UdpPacket(1000, 1000)

            oPacket.PayloadPacket = oIPPacket
            oIPPacket.PayloadPacket = oUDPPacket

            Dim oMemoryStream As New System.IO.MemoryStream()
            ' Four zero bytes form the chunk's source identifier.
            oMemoryStream.WriteByte(&H0)
            oMemoryStream.WriteByte(&H0)
            oMemoryStream.WriteByte(&H0)
            oMemoryStream.WriteByte(&H0)

            oMemoryStream.WriteByte(RTCPSourceDescription.RTCPSourceDescriptionChunk.SDES.SDESType.CNAME)
            Dim cBuffer = Main.gMachineName
            ' The length is written as one byte, so text longer than 255 characters makes the
            ' Integer-to-Byte conversion throw, and the catch rethrows it.
            oMemoryStream.WriteByte(cBuffer.Length)
            WriteString(oMemoryStream, cBuffer)

            oMemoryStream.WriteByte(RTCPSourceDescription.RTCPSourceDescriptionChunk.SDES.SDESType.NOTE)
            ' The note holds the current local time in invariant culture with a 12-hour clock and
            ' AM/PM, followed by the lower-cased UTC offset.
            Dim sNote = "Startup: " & DateTime.Now.ToString("yyyy-MM-dd hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & DateTime.Now.ToString("zzz", System.Globalization.CultureInfo.InvariantCulture).ToLower()


            oMemoryStream.WriteByte(sNote.Length)
            WriteString(oMemoryStream, sNote)

            oMemoryStream.WriteByte(RTCPSourceDescription.RTCPSourceDescriptionChunk.SDES.SDESType.TOOL)
            Dim sTool = "Tool: " & Main.gVersion
            oMemoryStream.WriteByte(sTool.Length)
            WriteString(oMemoryStream, sTool)

            ' The zero item type ends the chunk's item list, as Populate expects.
            oMemoryStream.WriteByte(&H0)

            ' Pads the chunk to a 32-bit boundary, because the header length counts whole words; a
            ' 37-byte chunk grows to 40.
            While oMemoryStream.Length Mod 4 <> 0
                oMemoryStream.WriteByte(&H0)
            End While

            Dim oNewMemoryStream As New System.IO.MemoryStream
            ' 0x81 sets version 2 with one chunk, and 0xCA is payload type 202 (SDES).
            oNewMemoryStream.WriteByte(&H81)
            oNewMemoryStream.WriteByte(&HCA)
            oNewMemoryStream.WriteByte(&H0)
            ' The body length in words equals the total length in words minus one, which is the
            ' field's meaning. A 40-byte body writes 10, and only the low byte is set.
            oNewMemoryStream.WriteByte(oMemoryStream.Length / 4)

            oMemoryStream.WriteTo(oNewMemoryStream)

            oUDPPacket.PayloadData = oNewMemoryStream.ToArray

            Return oPacket
        Catch ex As Exception
            Main.hLog.LogNormal("RTCPModule.CreateLoggingPacket Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try

    End Function
    ''' <summary>
    ''' Writes the ASCII bytes of the text without a length prefix or terminator; callers write the
    ''' length byte first.
    ''' </summary>
    Public Sub WriteString(ByVal oStream As System.IO.MemoryStream, ByVal sString As String)
        Dim vSourceBuffer() As Byte = System.Text.Encoding.ASCII.GetBytes(sString)
        oStream.Write(vSourceBuffer, 0, vSourceBuffer.Length)
    End Sub
End Module
''' <summary>
''' Accumulates decoded audio as an ordered list of items and merges consecutive additions of the
''' same audio type into one item.
''' </summary>
Public NotInheritable Class RTPStreamCompleteClass
    ''' <summary>
    ''' Stays Nothing until the first successful AppendItem; LengthMs treats that as zero.
    ''' </summary>
    Public Items As RTPStreamCompleteItemClass() = Nothing
    ''' <summary>
    ''' Adds silence of roughly the requested length using the codec's filler bytes, rounded to
    ''' whole default payloads.
    ''' </summary>
    Public Sub AppendSilenceItem(ByVal AudioType As RTPAudioType, ByVal LengthMs As Integer)
        Dim iLengthBytes As Integer = 0

        Try

            ' An unset audio type (the enum's zero value) falls back to G711Ulaw.
            If AudioType = Nothing Then AudioType = RTPAudioType.G711Ulaw

            ' With a rate of 8000 bytes per second and 250 ms this gives 8000 * 0.25 = 2000 bytes.
            iLengthBytes = RTPAudioTypeBytesPerSecond(AudioType) * (LengthMs / 1000)

            ' Rounds to whole payloads: with 160-byte payloads, 2000 / 160 = 12.5 is rounded by
            ' CInt to the even 12, giving 1920. A request shorter than half a payload rounds to
            ' zero and adds nothing.
            iLengthBytes = CInt(iLengthBytes / DefaultPayloadLength(AudioType)) * DefaultPayloadLength(AudioType)
            If iLengthBytes = 0 Then Exit Sub

            Dim oBytes() As Byte = Nothing
            oBytes = RTPAudioFiller(AudioType, iLengthBytes)
            If oBytes Is Nothing = False Then
                ' Speex silence is preceded by a separate 2-byte item holding the filler length
                ' low byte first; 1920 gives 128 then 7.
                If AudioType = RTPAudioType.Speex Then
                    Dim iHigh As Integer = 0
                    Dim iLow As Integer = 0
                    iHigh = Math.DivRem(oBytes.Length, 256, iLow)
                    Dim oUnknowned(1) As Byte
                    oUnknowned(0) = iLow
                    oUnknowned(1) = iHigh
                    AppendItem(AudioType, oUnknowned)
                End If
                AppendItem(AudioType, oBytes)
            End If


        Catch ex As Exception
            Main.hLog.LogNormal("RTPStreamCompleteClass.AppendSilenceItem Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Ignores null or empty data, rejects an unset audio type, and rebuilds Items as a new array
    ''' on every call.
    ''' </summary>
    Public Sub AppendItem(ByVal AudioType As RTPAudioType, ByVal Bytes As Byte())
        Dim oNewItemList As New List(Of RTPStreamCompleteItemClass)
        Try
            If Bytes Is Nothing Then Exit Sub
            If Bytes.Length = 0 Then Exit Sub
            If AudioType = Nothing Then Throw New Exception(("Unknown audio type"))
            If Me.Items Is Nothing = False Then oNewItemList.AddRange(Me.Items)

            Dim oNewItem As New RTPStreamCompleteItemClass
            oNewItem.AudioType = AudioType
            oNewItem.Bytes = Bytes
            ' Duration is derived from the byte rate and rounded to whole milliseconds when stored
            ' as an Integer.
            oNewItem.LengthMs = (Bytes.Length / RTPAudioTypeBytesPerSecond(AudioType)) * 1000

            ' When the last item has the same audio type, the new bytes are concatenated onto it
            ' rather than added as a new item.
            If oNewItemList.Count > 0 AndAlso oNewItemList(oNewItemList.Count - 1).AudioType = AudioType Then
                '  Should combine into the one item.
                oNewItemList(oNewItemList.Count - 1).Append(oNewItem)
            Else
                oNewItemList.Add(oNewItem)
            End If


            Me.Items = oNewItemList.ToArray()
        Catch ex As Exception
            Main.hLog.LogNormal("RTPStreamCompleteClass.AppendItem Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Sums the stored per-item durations, so rounding from each append is carried into the total.
    ''' </summary>
    Public Function LengthMs() As Integer
        Dim iResult As Integer = 0
        Try
            If Me.Items Is Nothing Then Return 0
            For Each mItem In Me.Items
                iResult += mItem.LengthMs
            Next
            Return iResult
        Catch ex As Exception
            Main.hLog.LogNormal("RTPStreamCompleteClass.LengthMs Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try


    End Function
End Class
''' <summary>
''' One run of audio bytes of a single type, with its duration in milliseconds.
''' </summary>
Public Class RTPStreamCompleteItemClass
    Public Property Bytes As Byte() = Nothing
    Public Property LengthMs As Integer = 0
    Public Property AudioType As RTPAudioType = RTPAudioType.Unknown
    ''' <summary>
    ''' Concatenates the other item's bytes after this item's bytes and adds its duration. The audio
    ''' types must match, and this item's Bytes must already be set.
    ''' </summary>
    Public Sub Append(ByVal NewItem As RTPStreamCompleteItemClass)
        Try
            If NewItem Is Nothing Then Throw New ArgumentNullException(("NewItem"))
            If Me.AudioType <> NewItem.AudioType Then Throw New Exception(("Audio type mismatch"))
            Dim oItem As New IO.MemoryStream()
            oItem.Write(Me.Bytes, 0, Me.Bytes.Length)
            oItem.Write(NewItem.Bytes, 0, NewItem.Bytes.Length)
            Me.Bytes = oItem.ToArray
            Me.LengthMs += NewItem.LengthMs

            ' Dispose is skipped if a Write throws, which leaves the stream to be collected.
            oItem.Dispose()
        Catch ex As Exception
            Main.hLog.LogNormal("RTPStreamCompleteItemClass.Append Error: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try


    End Sub
End Class
