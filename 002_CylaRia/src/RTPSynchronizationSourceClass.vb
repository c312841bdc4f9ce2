' Collects the RTP audio packets of one synchronization source into an ordered list of sequence
' ranges and joins them back into one audio byte array. AddPacket appends each packet to the last
' range if that range accepts its sequence number, and otherwise opens a new range, so ranges stay
' in arrival order. The totals and BuildAudio walk that list. BuildAudio fills any gap of more
' than 100 ms between the end of one range and the start of the next with silence, made by the
' first range able to produce filler.
Imports App.Text

''' <summary>
'''     A simple package of packets and a context
''' </summary>
<Serializable()> Public NotInheritable Class RTPSynchronizationSourceClass


    ''' <summary>
    ''' The range list starts empty, so the packet times stay at Date.MinValue until the first
    ''' AddPacket.
    ''' </summary>
    Sub New(id As Long, State As RTPStreamClass.enumRecordingState)
        SynchronizationSourceIdentifier = id
        RecordingState = State
    End Sub

    ''' <summary>
    ''' Ranges are kept in creation order and only the last one ever receives new packets; only
    ''' Clear empties the list.
    ''' </summary>
    Private _AllPackets As List(Of RTPSequenceRangeClass) = New List(Of RTPSequenceRangeClass)

    Public Property SynchronizationSourceIdentifier As Long = 0
    ''' <summary>
    ''' Date.MinValue means no packet has arrived yet. These are local arrival times from
    ''' Date.UtcNow, not values read from the packets.
    ''' </summary>
    Public Property FirstPacketUTCDateTime As Date = Date.MinValue
    Public Property LastPacketUTCDateTime As Date = Date.MinValue
    Public Property RecordingState As RTPStreamClass.enumRecordingState = RTPStreamClass.enumRecordingState.Recording

    ''' <summary>
    ''' Holds the sequence number of the most recent packet, not the highest one, and Clear leaves
    ''' it unchanged.
    ''' </summary>
    Public Property LastPacketSequenceNumber As Long = 0

    Public Sub AddPacket(RTPPacket As RTPAudioMessageClass)
        Try
            If RTPPacket Is Nothing Then
                Exit Sub
            End If
            ' Only the first packet after construction or Clear stamps the start time.
            If FirstPacketUTCDateTime = Date.MinValue Then
                FirstPacketUTCDateTime = Date.UtcNow
            End If
            LastPacketUTCDateTime = Date.UtcNow
            LastPacketSequenceNumber = RTPPacket.SequenceNumber
            ' With no ranges yet there is nothing to compare the sequence number against, so the
            ' packet always starts the first range.
            If _AllPackets.Count = 0 Then
                '
                ' add new
                _AllPackets.Add(New RTPSequenceRangeClass)
                _AllPackets(0).AddPacket(RTPPacket)
                Exit Sub
            End If
            ' Only the newest range is checked. A late packet that would fit an earlier range
            ' still opens a new range at the end.
            If _AllPackets(_AllPackets.Count - 1).IsSequenceWithinRange(RTPPacket) Then
                '
                ' Add Here
                _AllPackets(_AllPackets.Count - 1).AddPacket(RTPPacket)
                Exit Sub
            End If
            '
            ' Add in new one
            _AllPackets.Add(New RTPSequenceRangeClass)
            _AllPackets(_AllPackets.Count - 1).AddPacket(RTPPacket)
        Catch ex As Exception
            hLog.LogNormal(StringTable.GetString2799() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Scans the ranges in order and returns the first format that is not Unknown. It returns
    ''' Unknown when the list is empty or every range is Unknown.
    ''' </summary>
    Public ReadOnly Property AudioFormat As RTPAudioType
        Get
            Try
                If _AllPackets.Count = 0 Then
                    Return RTPAudioType.Unknown
                End If
                For Each i As RTPSequenceRangeClass In _AllPackets
                    If i.AudioFormat <> RTPAudioType.Unknown Then
                        Return i.AudioFormat
                    End If
                Next
                Return RTPAudioType.Unknown
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString2800() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Get
    End Property

    Public ReadOnly Property TotalLengthMs As Integer
        Get
            Try
                ' The property name acts as the accumulator. The result is the sum of the range
                ' lengths only, so silence that BuildAudio would insert between ranges is not
                ' counted.
                TotalLengthMs = 0
                For Each i As RTPSequenceRangeClass In _AllPackets
                    TotalLengthMs += i.TotalLengthMs
                Next
                Return TotalLengthMs
            Catch ex As Exception
                hLog.LogNormal(StringTable.GetString2801() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                Throw
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Sums the packet counts of the ranges and returns 0 for an empty list.
    ''' </summary>
    Public Function TotalPackets() As Long
        Dim lTotalPacketsAddedUp As Long = 0
        Try
            If _AllPackets.Count = 0 Then
                Return 0
            End If
            For Each i As RTPSequenceRangeClass In _AllPackets
                lTotalPacketsAddedUp += i.TotalPackets
            Next
            Return lTotalPacketsAddedUp
        Catch ex As Exception
            hLog.LogNormal(StringTable.GetString2802() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reuses the object for a new source id. RecordingState and LastPacketSequenceNumber keep
    ''' their old values.
    ''' </summary>
    Public Sub Clear(id As Long)
        Try
            _AllPackets.Clear()
            SynchronizationSourceIdentifier = id
            FirstPacketUTCDateTime = Date.MinValue
            LastPacketUTCDateTime = Date.MinValue
        Catch ex As Exception
            hLog.LogNormal(StringTable.GetString2803() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes each range's audio in list order and inserts filler before a range whose first packet
    ''' arrived more than 100 ms after the previous range's last packet. With no ranges it returns
    ''' an empty array.
    ''' </summary>
    Public Function BuildAudio() As Byte()
        Dim OutputMemoryStream As IO.MemoryStream = New IO.MemoryStream
        Dim PrevPacketDateTime As Date?
        PrevPacketDateTime = Nothing
        Try


            If _AllPackets.Count = 0 Then
                Return OutputMemoryStream.ToArray
            End If
            For Each i As RTPSequenceRangeClass In _AllPackets
                If PrevPacketDateTime IsNot Nothing Then
                    ' Example: the previous range ends at t=0 ms and the next starts at t=250 ms.
                    ' Since 250 > 100, 250 ms of filler is written. A gap of 100 ms or less adds
                    ' nothing.
                    If i.FirstPacketUTCDateTime > PrevPacketDateTime.Value.AddMilliseconds(100) Then
                        'ok theres a jump
                        Dim iFillerMs As Integer = 0
                        ' CInt rounds the span to whole milliseconds. It throws an overflow once
                        ' the gap exceeds the Integer range of milliseconds, about 24.8 days.
                        iFillerMs = CInt((i.FirstPacketUTCDateTime - PrevPacketDateTime.Value).TotalMilliseconds)
                        Dim FillerBytes() As Byte = Nothing
                        ' The filler comes from this class's BuildFillerFromTime, which asks the
                        ' first range that succeeds, not necessarily the range being written.
                        FillerBytes = BuildFillerFromTime(iFillerMs)
                        If FillerBytes IsNot Nothing Then
                            OutputMemoryStream.Write(FillerBytes, 0, FillerBytes.Length)
                            hLog.LogDebug(StringTable.GetString2804() & iFillerMs.ToString(StringTable.CachedString639()) & StringTable.GetString2805() & i.ToString() & StringTable.CachedString59())
                        End If
                    End If
                End If
                Try
                    Dim PacketBytes() As Byte = Nothing
                    PacketBytes = i.BuildAudio()
                    If PacketBytes IsNot Nothing Then
                        OutputMemoryStream.Write(PacketBytes, 0, PacketBytes.Length)

                        hLog.LogDebug(StringTable.GetString2804() & PacketBytes.Length.ToString(StringTable.CachedString639()) & StringTable.GetString2806() & Hex(SynchronizationSourceIdentifier) & StringTable.GetString2807() & i.ToString() & StringTable.CachedString59())
                    End If
                Catch ex As Exception
                    hLog.LogNormal(StringTable.GetString2808() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                    Throw
                End Try
                ' The gap check for the next range is measured from this range's last packet time.
                PrevPacketDateTime = i.LastPacketUTCDateTime

            Next
            hLog.LogDebug(StringTable.GetString2809() & OutputMemoryStream.Length.ToString(StringTable.CachedString639()) & StringTable.GetString2810())
            Return OutputMemoryStream.ToArray
        Catch ex As Exception
            hLog.LogNormal(StringTable.GetString2811() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Tries each range in turn and returns the first result that does not throw; the failures are
    ''' only logged. If every range throws, it raises an exception. An empty list gives an empty
    ''' array.
    ''' </summary>
    Public Function BuildFillerFromTime(PrePendingSilenceMs As Integer) As Byte()
        Try
            If _AllPackets.Count = 0 Then
                BuildFillerFromTime = {}
                Exit Function
            End If
            For Each i As RTPSequenceRangeClass In _AllPackets
                Try
                    Return i.BuildFillerFromTime(PrePendingSilenceMs)
                Catch ex As Exception
                    hLog.LogNormal(StringTable.GetString2808() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                End Try
            Next
            Throw New Exception(StringTable.GetString2812())
        Catch ex As Exception
            hLog.LogNormal(StringTable.GetString2811() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-range-that-succeeds pattern as BuildFillerFromTime, but the filler size
    ''' is given in bytes rather than milliseconds.
    ''' </summary>
    Public Function BuildFillerFromByteLength(iBytesOfFiller As Integer) As Byte()
        Try
            If _AllPackets.Count = 0 Then
                BuildFillerFromByteLength = {}
                Exit Function
            End If
            For Each i As RTPSequenceRangeClass In _AllPackets
                Try
                    Return i.BuildFillerFromByteLength(iBytesOfFiller)
                Catch ex As Exception
                    hLog.LogNormal(StringTable.GetString2808() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
                End Try
            Next
            Throw New Exception(StringTable.GetString2812())
        Catch ex As Exception
            hLog.LogNormal(StringTable.GetString2811() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function
End Class
