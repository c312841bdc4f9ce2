''' <summary>
''' A run of RTP packets of one synchronization source whose sequence numbers lie close together.
''' Packets are kept in sequence order, so reordered packets take their place; a few missing
''' packets inside the run are filled with silence when the audio is built.
''' </summary>
<Serializable()> Public NotInheritable Class RTPSequenceRangeClass

    ''' <summary>
    ''' How far (in packets) a sequence number may lie outside the run and still belong to it.
    ''' </summary>
    Private Const SEQUENCE_TOLERANCE As Integer = 10

    ''' <summary>
    ''' Keyed by the sequence distance from the first packet, so the run survives the 16-bit wrap.
    ''' </summary>
    Private _Packets As New SortedList(Of Integer, RTPAudioMessageClass)
    Private _FirstSequenceNumber As Integer = 0

    Public Property FirstPacketUTCDateTime As Date = Date.MinValue
    Public Property LastPacketUTCDateTime As Date = Date.MinValue

    Public Sub New()
    End Sub

    Private Function SequenceOffset(RTPPacket As RTPAudioMessageClass) As Integer
        Return ((RTPPacket.SequenceNumber - _FirstSequenceNumber + 32768 + 65536) Mod 65536) - 32768
    End Function

    Public Sub AddPacket(RTPPacket As RTPAudioMessageClass)
        Dim dtArrival As Date = If(RTPPacket.ArrivalTimeUTC = Date.MinValue, Date.UtcNow, RTPPacket.ArrivalTimeUTC)
        If _Packets.Count = 0 Then _FirstSequenceNumber = RTPPacket.SequenceNumber
        Dim iOffset As Integer = SequenceOffset(RTPPacket)
        ' A repeated packet is kept once.
        If _Packets.ContainsKey(iOffset) Then Exit Sub
        _Packets.Add(iOffset, RTPPacket)
        If FirstPacketUTCDateTime = Date.MinValue OrElse dtArrival < FirstPacketUTCDateTime Then FirstPacketUTCDateTime = dtArrival
        If dtArrival > LastPacketUTCDateTime Then LastPacketUTCDateTime = dtArrival
    End Sub

    Public Function IsSequenceWithinRange(RTPPacket As RTPAudioMessageClass) As Boolean
        If _Packets.Count = 0 Then Return True
        Dim iOffset As Integer = SequenceOffset(RTPPacket)
        Return iOffset >= _Packets.Keys(0) - SEQUENCE_TOLERANCE AndAlso iOffset <= _Packets.Keys(_Packets.Count - 1) + SEQUENCE_TOLERANCE
    End Function

    ''' <summary>
    ''' The codec of the first packet whose payload type names a known codec.
    ''' </summary>
    Public ReadOnly Property AudioFormat As RTPAudioType
        Get
            For Each oPacket As RTPAudioMessageClass In _Packets.Values
                Dim eType As RTPAudioType = RTPPayloadTypeToeNum(oPacket.PayloadType)
                If eType <> RTPAudioType.Unknown Then Return eType
            Next
            Return RTPAudioType.Unknown
        End Get
    End Property

    ''' <summary>
    ''' The length of the audio that BuildAudio gives, in milliseconds.
    ''' </summary>
    Public ReadOnly Property TotalLengthMs As Integer
        Get
            If AudioFormat = RTPAudioType.Unknown Then Return 0
            Return CInt(CLng(BuildAudio().Length) * 1000 \ RTPAudioTypeBytesPerSecond(AudioFormat))
        End Get
    End Property

    Public Function TotalPackets() As Long
        Return _Packets.Count
    End Function

    ''' <summary>
    ''' The payloads in sequence order. Each missing sequence number is filled with silence as long as
    ''' the packet before it.
    ''' </summary>
    Public Function BuildAudio() As Byte()
        Using oStream As New IO.MemoryStream
            Dim iPreviousOffset As Integer = Integer.MinValue
            Dim iPreviousLength As Integer = 0
            For Each oEntry As KeyValuePair(Of Integer, RTPAudioMessageClass) In _Packets
                If iPreviousOffset <> Integer.MinValue AndAlso oEntry.Key > iPreviousOffset + 1 AndAlso iPreviousLength > 0 Then
                    Dim bFiller() As Byte = BuildFillerFromByteLength((oEntry.Key - iPreviousOffset - 1) * iPreviousLength)
                    oStream.Write(bFiller, 0, bFiller.Length)
                End If
                If oEntry.Value.Bytes IsNot Nothing Then oStream.Write(oEntry.Value.Bytes, 0, oEntry.Value.Bytes.Length)
                iPreviousOffset = oEntry.Key
                iPreviousLength = If(oEntry.Value.Bytes Is Nothing, 0, oEntry.Value.Bytes.Length)
            Next
            Return oStream.ToArray
        End Using
    End Function

    Public Function BuildFillerFromTime(iMs As Integer) As Byte()
        Return BuildFillerFromByteLength(CInt(CLng(iMs) * RTPAudioTypeBytesPerSecond(AudioFormat) \ 1000))
    End Function

    Public Function BuildFillerFromByteLength(iBytes As Integer) As Byte()
        Return RTPAudioFiller(AudioFormat, iBytes)
    End Function

    Public Overrides Function ToString() As String
        Return "RTP range of " & _Packets.Count.ToString & " packets from sequence " & _FirstSequenceNumber.ToString & " (" & AudioFormat.ToString & ", " & FirstPacketUTCDateTime.ToString("HH:mm:ss.fff") & " to " & LastPacketUTCDateTime.ToString("HH:mm:ss.fff") & ")"
    End Function

End Class
