Imports SharpPcap

''' <summary>
''' One monitored network card (or a capture file): it captures the card's frames and hands them to
''' its packet processor, which holds the card's calls. Made without a device, it captures nothing
''' and only holds the calls that the listeners (SIPREC, CDC, Mitel) create.
''' </summary>
Public Class EthernetMonitorAdapter

    Public oPacketProcessor As New PacketProcessorClass
    Private mDevice As ICaptureDevice

    Public ReadOnly Property NetworkDeviceDescription As String = String.Empty
    Public ReadOnly Property FullDeviceDescription As String = "no network card"

    Public Sub New(oDevice As ICaptureDevice)
        mDevice = oDevice
        If oDevice Is Nothing Then Exit Sub
        NetworkDeviceDescription = oDevice.Description
        FullDeviceDescription = oDevice.Name & If(String.IsNullOrEmpty(oDevice.Description), "", " (" & oDevice.Description & ")")
    End Sub

    ''' <summary>
    ''' Opens the device (promiscuous, each packet handed on at once, with the LANPacketFilter setting on a network card) and starts
    ''' capturing; throws when the device cannot be opened.
    ''' </summary>
    Public Sub Start()
        If mDevice Is Nothing Then Exit Sub
        AddHandler mDevice.OnPacketArrival, PacketArrivalHandler(Me)
        mDevice.Open(DeviceModes.Promiscuous Or DeviceModes.MaxResponsiveness, 1000)
        If TypeOf mDevice Is LibPcap.LibPcapLiveDevice AndAlso My.Settings.LANPacketFilter.Length > 0 Then mDevice.Filter = My.Settings.LANPacketFilter
        mDevice.StartCapture()
    End Sub

    ''' <summary>
    ''' SharpPcap hands each packet in a PacketCapture, a by-reference structure that Visual Basic
    ''' cannot name. This builds the PacketArrivalEventHandler that takes the packet's RawCapture
    ''' (PacketCapture.GetPacket) and passes it to PacketArrival.
    ''' </summary>
    Private Shared Function PacketArrivalHandler(oTarget As EthernetMonitorAdapter) As PacketArrivalEventHandler
        Dim tPacketCapture As Type = GetType(ICaptureDevice).Assembly.GetType("SharpPcap.PacketCapture")
        Dim oMethod As New Reflection.Emit.DynamicMethod("PacketArrival", Nothing, {GetType(EthernetMonitorAdapter), GetType(Object), tPacketCapture}, GetType(EthernetMonitorAdapter).Module, True)
        Dim oIL As Reflection.Emit.ILGenerator = oMethod.GetILGenerator()
        oIL.Emit(Reflection.Emit.OpCodes.Ldarg_0)
        oIL.Emit(Reflection.Emit.OpCodes.Ldarga_S, CByte(2))
        oIL.Emit(Reflection.Emit.OpCodes.Call, tPacketCapture.GetMethod("GetPacket"))
        oIL.Emit(Reflection.Emit.OpCodes.Call, GetType(EthernetMonitorAdapter).GetMethod("PacketArrival", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance))
        oIL.Emit(Reflection.Emit.OpCodes.Ret)
        Return CType(oMethod.CreateDelegate(GetType(PacketArrivalEventHandler), oTarget), PacketArrivalEventHandler)
    End Function

    Private Sub PacketArrival(oRawCapture As RawCapture)
        oPacketProcessor.ProcessPacket(oRawCapture)
    End Sub

    Public Sub StopBegin()
        Try
            If mDevice IsNot Nothing AndAlso mDevice.Started Then mDevice.StopCapture()
        Catch ex As Exception
            hLog.LogNormal("Error: VOIP: EthernetMonitorAdapter: StopBegin(): " & ex.Message & ".")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the device and ends the calls still in progress.
    ''' </summary>
    Public Sub [Stop]()
        Try
            If mDevice IsNot Nothing Then mDevice.Close()
        Catch ex As Exception
            hLog.LogNormal("Error: VOIP: EthernetMonitorAdapter: Stop(): " & ex.Message & ".")
        End Try
        oPacketProcessor.Stop()
    End Sub

    Public Function FindCallPartyByPhoneNumber(sPhonenumber As String) As CallPartyClass
        Return oPacketProcessor.oCalls.FindCallPartyByPhoneNumber(sPhonenumber)
    End Function

End Class
