Imports System.Xml
Imports Xunit

''' <summary>
''' Capture, call model and RTP recording: calls made the way the listeners make them, RTP read from
''' pcap files through SharpPcap's file reader device by an adapter as EthernetMonitor makes it, and
''' the record and audio that the call's end writes into the post-process queue.
''' </summary>
Public Class CaptureTests
    Inherits ServiceTestBase

    Private Shared ReadOnly T0 As New Date(2026, 1, 2, 3, 4, 5, DateTimeKind.Utc)
    ''' <summary>The post-process queue beside the running service, where a call's end writes its record and audio.</summary>
    Friend Shared ReadOnly Property QueueFolder As String
        Get
            Return gApplicationPath & App.Text.StringTable.LocalizedString2525()
        End Get
    End Property

    Public Sub New()
        ' No card is selected, so the service keeps the one adapter without capture.
        Settings.AdaptersSelected = New ArrayList From {"no-such-card"}
        Service.StartService()
        If IO.Directory.Exists(QueueFolder) Then IO.Directory.Delete(QueueFolder, True)
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        If IO.Directory.Exists(QueueFolder) Then IO.Directory.Delete(QueueFolder, True)
    End Sub

    Private Shared Function NewCall(sCallID As String, sCallerAddress As String, iCallerPort As Integer, sDestinationAddress As String, iDestinationPort As Integer) As CallClass
        Dim oCall As New CallClass With {.CallID = sCallID, .StartDateTimeUTC = T0, .UsingRFC2833 = True}
        oCall.Caller.Phonenumber = "100"
        oCall.Caller.Name = "Alice"
        oCall.Destination.Phonenumber = "200"
        oCall.Caller.RXAudioAddressAdd(sCallerAddress, iCallerPort)
        oCall.Destination.RXAudioAddressAdd(sDestinationAddress, iDestinationPort)
        Return oCall
    End Function

    ''' <summary>
    ''' Runs the frames (with their arrival times) through a new adapter that holds oCall, to the
    ''' file's end.
    ''' </summary>
    Private Shared Function Capture(oCall As CallClass, oFrames As List(Of KeyValuePair(Of Date, Byte()))) As EthernetMonitorAdapter
        Dim oDevice As New SharpPcap.LibPcap.CaptureFileReaderDevice(CapturePackets.WritePcap(oFrames))
        Dim oAdapter As New EthernetMonitorAdapter(oDevice)
        Dim bEnded As Boolean = False
        AddHandler oDevice.OnCaptureStopped, Sub(oSender, eStatus) bEnded = True
        oAdapter.oPacketProcessor.oCalls.Add(oCall)
        oAdapter.Start()
        Assert.True(WaitFor(Function() bEnded))
        Return oAdapter
    End Function

    Private Function EndCall(oAdapter As EthernetMonitorAdapter, oCall As CallClass) As XmlDocument
        oAdapter.oPacketProcessor.oCalls.RemoveByCallID(oCall.CallID)
        oAdapter.StopBegin()
        oAdapter.Stop()
        Dim oRecord As New XmlDocument
        oRecord.Load(IO.Path.Combine(QueueFolder, "CallRecord" & oCall.UniqueID & ".xml"))
        Return oRecord
    End Function

    ''' <summary>A party's audio file that the record names, in the post-process queue.</summary>
    Friend Shared Function Audio(oRecord As XmlDocument, sParty As String) As Byte()
        Return IO.File.ReadAllBytes(IO.Path.Combine(QueueFolder, oRecord.SelectSingleNode("/call/" & sParty & "/audio/@filename").Value))
    End Function

    <Fact>
    Public Sub CallRecordsBothPartiesWithGapReorderAndKeypresses()
        Dim oCall As CallClass = NewCall("call-1", "10.0.0.1", 40000, "10.0.0.2", 40002)
        Dim oFrames As New List(Of KeyValuePair(Of Date, Byte()))
        ' Caller: A-law, sequence 100-149, then nothing for 500 ms, then 175-199; 121 comes before 120.
        For iSequence = 100 To 199
            If iSequence >= 150 AndAlso iSequence < 175 Then Continue For
            Dim iSent As Integer = If(iSequence = 120, 121, If(iSequence = 121, 120, iSequence))
            oFrames.Add(CapturePackets.Rtp(T0.AddMilliseconds((iSequence - 100) * 20), "10.0.0.1", 40000, 8, iSent, &H1111, CByte(iSent Mod 100), 160))
        Next
        ' Destination: one second of µ-law, an RTP packet to no call, and the keys 5 and # as RFC 2833
        ' events whose end packets come three times and have the same duration.
        For iSequence = 1 To 50
            oFrames.Add(CapturePackets.Rtp(T0.AddMilliseconds(iSequence * 20), "10.0.0.2", 40002, 0, iSequence, &H2222, 7, 160))
        Next
        oFrames.Add(CapturePackets.Rtp(T0, "10.0.0.9", 40002, 0, 1, &H3333, 7, 160))
        For Each oKey In {New With {.Event = 5, .Ms = 300}, New With {.Event = 11, .Ms = 600}}
            For i = 0 To 4
                Dim iDuration As Integer = If(i >= 2, 800, 160 * (i + 1))
                Dim bEvent() As Byte = {CByte(oKey.Event), CByte(If(i >= 2, 128, 0) Or 10), CByte(iDuration >> 8), CByte(iDuration And 255)}
                oFrames.Add(CapturePackets.Rtp(T0.AddMilliseconds(oKey.Ms + i * 20), "10.0.0.2", 40002, 101, 60 + oKey.Ms + i, &H2222, bEvent))
            Next
        Next
        oFrames.Sort(Function(a, b) a.Key.CompareTo(b.Key))
        Dim oAdapter As EthernetMonitorAdapter = Capture(oCall, oFrames)

        Dim oRecord As XmlDocument = EndCall(oAdapter, oCall)
        Assert.Equal("2", oRecord.SelectSingleNode("/call/@durationsec").Value)
        Assert.Equal("call-1", oRecord.SelectSingleNode("/call/@voipcallid").Value)
        Assert.Equal("100", oRecord.SelectSingleNode("/call/caller/@phonenumber").Value)
        Assert.Equal("Alice", oRecord.SelectSingleNode("/call/caller/@name").Value)
        Assert.Equal("10.0.0.1:40000", oRecord.SelectSingleNode("/call/caller/@mediaendpoint").Value)
        Assert.Equal("G711Alaw", oRecord.SelectSingleNode("/call/caller/@codec").Value)
        Assert.Equal("G711Ulaw", oRecord.SelectSingleNode("/call/destination/@codec").Value)
        Assert.Equal({"5@340", "#@640"}, From oNode As XmlNode In oRecord.SelectNodes("/call/destination/keypresses/keypress") Select oNode.Attributes("key").Value & "@" & oNode.Attributes("timems").Value)

        ' 50 packets, 520 ms of A-law silence from the last packet before the gap to the first after
        ' it, then 25 packets; the reordered packets in their place.
        Dim bCaller() As Byte = Audio(oRecord, "caller")
        Assert.Equal(50 * 160 + 4160 + 25 * 160, bCaller.Length)
        Assert.Equal({CByte(19), CByte(20), CByte(21), CByte(22)}, {bCaller(19 * 160), bCaller(20 * 160), bCaller(21 * 160), bCaller(22 * 160)})
        Assert.Equal(CByte(&HD5), bCaller(8000 + 2000))
        Assert.Equal(CByte(75), bCaller(8000 + 4160))
        Assert.Equal(50 * 160, Audio(oRecord, "destination").Length)
    End Sub

    <Fact>
    Public Sub FragmentedRTPIsReassembled()
        Dim oCall As CallClass = NewCall("call-2", "10.0.0.1", 40000, "10.0.0.2", 40002)
        Dim bPayload(1999) As Byte
        For i = 0 To bPayload.Length - 1 : bPayload(i) = CByte(i Mod 251) : Next
        ' Two IP fragments (1480 and 548 bytes of the UDP datagram), the last one first and twice.
        Dim oFrames As List(Of KeyValuePair(Of Date, Byte())) = CapturePackets.RtpFragments(T0, "10.0.0.1", 40000, 8, 1, &H1111, bPayload, 1480)
        oFrames.Reverse()
        oFrames.Insert(1, oFrames(0))   ' the last fragment twice, as a mirrored port can deliver it
        Dim oRecord As XmlDocument = EndCall(Capture(oCall, oFrames), oCall)
        Assert.Equal(bPayload, Audio(oRecord, "caller"))
    End Sub

    <Fact>
    Public Sub PausedSpanIsLeftOut()
        Dim oCall As CallClass = NewCall("call-3", "10.0.0.1", 40000, "10.0.0.2", 40002)
        Dim oCalls As CallsClass = oEthernetMonitor.Adapters(0).oPacketProcessor.oCalls
        oCalls.Add(oCall)
        For iSequence = 1 To 150
            If iSequence = 51 Then oCall.Caller.mRTPStreamClass.ChangeRecordingState(RTPStreamClass.enumRecordingState.Paused)
            If iSequence = 101 Then oCall.Caller.mRTPStreamClass.ChangeRecordingState(RTPStreamClass.enumRecordingState.Recording)
            oCall.Caller.mRTPStreamClass.AddPacket(New RTPAudioMessageClass With {.SequenceNumber = iSequence, .SynchronizationSourceIdentifier = 1, .PayloadType = 8, .ArrivalTimeUTC = T0.AddMilliseconds(iSequence * 20), .Bytes = New Byte(159) {}})
        Next
        oCalls.RemoveByCallID("call-3")
        Dim oRecord As New XmlDocument
        oRecord.Load(IO.Path.Combine(QueueFolder, "CallRecord" & oCall.UniqueID & ".xml"))
        Assert.Equal("2", oRecord.SelectSingleNode("/call/@durationsec").Value)
        Assert.Equal(100 * 160, Audio(oRecord, "caller").Length)
    End Sub

    <Fact>
    Public Sub CallsNotKeptLeaveNoRecordAndStoppedMediaEndsACall()
        Dim oCalls As CallsClass = oEthernetMonitor.Adapters(0).oPacketProcessor.oCalls
        Dim oDuplicate As CallClass = NewCall("call-6", "10.0.0.1", 40000, "10.0.0.2", 40002)
        oDuplicate.KeepRecording = False
        oCalls.Add(oDuplicate)
        oCalls.RemoveByCallID("call-6")
        Assert.False(IO.File.Exists(IO.Path.Combine(QueueFolder, "CallRecord" & oDuplicate.UniqueID & ".xml")))

        ' While recording is disabled the call's RTP is not kept; once its media stops the
        ' inactivity check ends the call and writes its record.
        Dim oCall As CallClass = NewCall("call-7", "10.0.0.1", 40000, "10.0.0.2", 40002)
        gRecordingDisabled = True
        Dim oAdapter As EthernetMonitorAdapter = Capture(oCall, New List(Of KeyValuePair(Of Date, Byte())) From {CapturePackets.Rtp(T0, "10.0.0.1", 40000, 8, 1, 1, 0, 160)})
        gRecordingDisabled = False
        oAdapter.oPacketProcessor.oCalls.RemoveInactive(Date.UtcNow.AddSeconds(1))
        Assert.Equal(0L, oAdapter.oPacketProcessor.oCalls.InProgress)
        Dim oRecord As New XmlDocument
        oRecord.Load(IO.Path.Combine(QueueFolder, "CallRecord" & oCall.UniqueID & ".xml"))
        Assert.Equal("0", oRecord.SelectSingleNode("/call/@durationsec").Value)
        Assert.Null(oRecord.SelectSingleNode("//audio"))
    End Sub

    <Fact>
    Public Sub WithoutACardOneAdapterHoldsTheCallsAndCountsThem()
        Assert.Single(oEthernetMonitor.Adapters)
        Dim oCalls As CallsClass = oEthernetMonitor.Adapters(0).oPacketProcessor.oCalls
        oCalls.Add(NewCall("call-4", "10.0.0.1", 40000, "10.0.0.2", 40002))
        oCalls.Add(NewCall("call-5", "10.0.0.1", 40010, "10.0.0.2", 40012))
        Assert.Equal(2L, oEthernetMonitor.CallsCurrentlyRecording)
        Assert.Equal(0L, oEthernetMonitor.CallsToday)
        oCalls.RemoveByCallID("call-4")
        Assert.Equal(1L, oEthernetMonitor.CallsCurrentlyRecording)
        Assert.Equal(1L, oEthernetMonitor.CallsToday)
        Settings.IncludeIncompleteCallsInTotal = True
        Assert.Equal(2L, oEthernetMonitor.CallsToday)
    End Sub

    <Fact>
    Public Sub AvailableDeviceNamesListsThisMachinesCards()
        Dim aNames() As String = (From oDevice In EthernetMonitor.AvailableDeviceNames() Select oDevice.Key).ToArray
        Assert.Contains("lo", aNames)
        For Each oInterface In Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            If oInterface.OperationalStatus = Net.NetworkInformation.OperationalStatus.Up AndAlso oInterface.GetIPProperties.UnicastAddresses.Any(Function(a) a.Address.AddressFamily = Net.Sockets.AddressFamily.InterNetwork) Then
                Assert.Contains(oInterface.Name, aNames)
            End If
        Next
    End Sub

End Class
