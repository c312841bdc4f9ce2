''' <summary>
''' Builds the frames of the capture tests (Ethernet, IPv4, UDP, RTP; IPv4 fragments on request) and
''' writes them with their arrival times as a pcap file.
''' </summary>
Friend Module CapturePackets

    Friend Function Rtp(dtArrival As Date, sDestination As String, iDestinationPort As Integer, iPayloadType As Integer, iSequence As Integer, lSSRC As Long, bFill As Byte, iLength As Integer) As KeyValuePair(Of Date, Byte())
        Dim bPayload(iLength - 1) As Byte
        For i = 0 To iLength - 1 : bPayload(i) = bFill : Next
        Return Rtp(dtArrival, sDestination, iDestinationPort, iPayloadType, iSequence, lSSRC, bPayload)
    End Function

    Friend Function Rtp(dtArrival As Date, sDestination As String, iDestinationPort As Integer, iPayloadType As Integer, iSequence As Integer, lSSRC As Long, bPayload() As Byte) As KeyValuePair(Of Date, Byte())
        Return RtpFragments(dtArrival, sDestination, iDestinationPort, iPayloadType, iSequence, lSSRC, bPayload, 65528)(0)
    End Function

    ''' <summary>
    ''' One RTP packet (timestamp 160 per sequence number) in a UDP datagram from 10.0.0.100:5000, cut
    ''' into IPv4 fragments of at most iFragmentBytes (a multiple of 8) of the datagram each.
    ''' </summary>
    Friend Function RtpFragments(dtArrival As Date, sDestination As String, iDestinationPort As Integer, iPayloadType As Integer, iSequence As Integer, lSSRC As Long, bPayload() As Byte, iFragmentBytes As Integer) As List(Of KeyValuePair(Of Date, Byte()))
        Dim bDatagram(8 + 12 + bPayload.Length - 1) As Byte
        Dim lTimestamp As Long = iSequence * 160L
        Dim aFields() As Long = {5000, 2, iDestinationPort, 2, bDatagram.Length, 2, 0, 2, &H80, 1, iPayloadType, 1, iSequence, 2, lTimestamp, 4, lSSRC, 4}
        Dim iOffset As Integer = 0
        For i = 0 To aFields.Length - 1 Step 2
            For iByte = 0 To CInt(aFields(i + 1)) - 1
                bDatagram(iOffset) = CByte((aFields(i) >> (8 * (CInt(aFields(i + 1)) - 1 - iByte))) And 255)
                iOffset += 1
            Next
        Next
        bPayload.CopyTo(bDatagram, 20)
        Dim oFrames As New List(Of KeyValuePair(Of Date, Byte()))
        For iFragment = 0 To bDatagram.Length - 1 Step iFragmentBytes
            Dim iLength As Integer = Math.Min(iFragmentBytes, bDatagram.Length - iFragment)
            Dim bFrame(14 + 20 + iLength - 1) As Byte
            bFrame(12) = 8
            bFrame(14) = &H45
            bFrame(16) = CByte((20 + iLength) >> 8) : bFrame(17) = CByte((20 + iLength) And 255)
            bFrame(18) = CByte(iSequence >> 8) : bFrame(19) = CByte(iSequence And 255)
            Dim iFlagsOffset As Integer = If(iFragment + iLength < bDatagram.Length, &H2000, 0) Or (iFragment \ 8)
            bFrame(20) = CByte(iFlagsOffset >> 8) : bFrame(21) = CByte(iFlagsOffset And 255)
            bFrame(22) = 64 : bFrame(23) = 17
            Net.IPAddress.Parse("10.0.0.100").GetAddressBytes.CopyTo(bFrame, 26)
            Net.IPAddress.Parse(sDestination).GetAddressBytes.CopyTo(bFrame, 30)
            Array.Copy(bDatagram, iFragment, bFrame, 34, iLength)
            oFrames.Add(New KeyValuePair(Of Date, Byte())(dtArrival, bFrame))
        Next
        Return oFrames
    End Function

    ''' <summary>
    ''' Writes a pcap file (Ethernet link type) of the frames with their arrival times.
    ''' </summary>
    Friend Function WritePcap(oFrames As List(Of KeyValuePair(Of Date, Byte()))) As String
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), System.Guid.NewGuid.ToString("N") & ".pcap")
        Using oWriter As New IO.BinaryWriter(IO.File.Create(sFile))
            oWriter.Write(&HA1B2C3D4UI) : oWriter.Write(CUShort(2)) : oWriter.Write(CUShort(4))
            oWriter.Write(0UI) : oWriter.Write(0UI) : oWriter.Write(65535UI) : oWriter.Write(1UI)
            For Each oFrame In oFrames
                Dim lTicks As Long = (oFrame.Key - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).Ticks
                oWriter.Write(CUInt(lTicks \ TimeSpan.TicksPerSecond)) : oWriter.Write(CUInt((lTicks Mod TimeSpan.TicksPerSecond) \ 10))
                oWriter.Write(CUInt(oFrame.Value.Length)) : oWriter.Write(CUInt(oFrame.Value.Length))
                oWriter.Write(oFrame.Value)
            Next
        End Using
        Return sFile
    End Function

End Module
