Imports System.Net
Imports PacketDotNet

''' <summary>
''' Builds captured frames for the decoder tests: Ethernet/IPv4/UDP or TCP with a given payload,
''' parsed back so that each layer knows its parent, and pcap files holding them.
''' </summary>
Friend Module DecoderPackets

    Private Function Frame(sSource As String, sDestination As String, oTransport As Packet) As EthernetPacket
        Dim oIp As New IPv4Packet(IPAddress.Parse(sSource), IPAddress.Parse(sDestination)) With {.PayloadPacket = oTransport}
        Dim oEth As New EthernetPacket(NetworkInformation.PhysicalAddress.Parse("020000000001"), NetworkInformation.PhysicalAddress.Parse("020000000002"), EthernetType.IPv4) With {.PayloadPacket = oIp}
        oIp.UpdateCalculatedValues()
        Return oEth
    End Function

    Friend Function UdpFrame(sSource As String, iSourcePort As Integer, sDestination As String, iDestinationPort As Integer, bPayload As Byte()) As Byte()
        Dim oUdp As New UdpPacket(CUShort(iSourcePort), CUShort(iDestinationPort)) With {.PayloadData = bPayload}
        Dim oEth = Frame(sSource, sDestination, oUdp)
        oUdp.UpdateCalculatedValues()
        Return oEth.Bytes
    End Function

    Friend Function TcpFrame(sSource As String, iSourcePort As Integer, sDestination As String, iDestinationPort As Integer, bPayload As Byte()) As Byte()
        Dim oTcp As New TcpPacket(CUShort(iSourcePort), CUShort(iDestinationPort)) With {.PayloadData = bPayload, .Push = True, .Acknowledgment = True}
        Return Frame(sSource, sDestination, oTcp).Bytes
    End Function

    Friend Function Udp(sSource As String, iSourcePort As Integer, sDestination As String, iDestinationPort As Integer, bPayload As Byte()) As UdpPacket
        Return Packet.ParsePacket(LinkLayers.Ethernet, UdpFrame(sSource, iSourcePort, sDestination, iDestinationPort, bPayload)).Extract(Of UdpPacket)()
    End Function

    Friend Function Tcp(sSource As String, iSourcePort As Integer, sDestination As String, iDestinationPort As Integer, bPayload As Byte()) As TcpPacket
        Return Packet.ParsePacket(LinkLayers.Ethernet, TcpFrame(sSource, iSourcePort, sDestination, iDestinationPort, bPayload)).Extract(Of TcpPacket)()
    End Function

    Friend Function Ascii(sText As String) As Byte()
        Return Text.Encoding.ASCII.GetBytes(sText)
    End Function

    ''' <summary>
    ''' The bytes of sText (ASCII) written at iOffset of a zero-filled payload of iLength bytes.
    ''' </summary>
    Friend Function Fields(iLength As Integer, ParamArray oFields() As Object) As Byte()
        Dim bPayload(iLength - 1) As Byte
        For i = 0 To oFields.Length - 1 Step 2
            Ascii(CStr(oFields(i + 1))).CopyTo(bPayload, CInt(oFields(i)))
        Next
        Return bPayload
    End Function

    ''' <summary>
    ''' Writes a pcap file (Ethernet link type) holding the frames one millisecond apart.
    ''' </summary>
    Friend Function WritePcap(ParamArray bFrames()() As Byte) As String
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), System.Guid.NewGuid.ToString("N") & ".pcap")
        Using oWriter As New IO.BinaryWriter(IO.File.Create(sFile))
            oWriter.Write(&HA1B2C3D4UI) : oWriter.Write(CUShort(2)) : oWriter.Write(CUShort(4))
            oWriter.Write(0UI) : oWriter.Write(0UI) : oWriter.Write(65535UI) : oWriter.Write(1UI)
            Dim iSeconds As UInteger = CUInt((Date.UtcNow - New Date(1970, 1, 1)).TotalSeconds)
            For i = 0 To bFrames.Length - 1
                oWriter.Write(iSeconds) : oWriter.Write(CUInt(i * 1000))
                oWriter.Write(CUInt(bFrames(i).Length)) : oWriter.Write(CUInt(bFrames(i).Length))
                oWriter.Write(bFrames(i))
            Next
        End Using
        Return sFile
    End Function

    ''' <summary>
    ''' Writes the frames into a pcap file and captures it through an adapter, as EthernetMonitor
    ''' makes them; returns that adapter's packet processor once the file is read.
    ''' </summary>
    Friend Function Replay(ParamArray bFrames()() As Byte) As CylaRia.PacketProcessorClass
        Dim oDevice As New SharpPcap.LibPcap.CaptureFileReaderDevice(WritePcap(bFrames))
        Dim oStopped As New Threading.ManualResetEvent(False)
        AddHandler oDevice.OnCaptureStopped, Sub(sender, status) oStopped.Set()
        Dim oAdapter As New CylaRia.EthernetMonitorAdapter(oDevice)
        oAdapter.Start()
        If Not oStopped.WaitOne(10000) Then Throw New TimeoutException("capture file not read")
        Return oAdapter.oPacketProcessor
    End Function

End Module
