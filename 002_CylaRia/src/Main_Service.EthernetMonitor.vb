Imports SharpPcap

Public Class EthernetMonitor
  Friend Adapters As New List(Of EthernetMonitorAdapter)
  Private AdapterCount As Integer? = Nothing
  Public oWMIMonitor As New WMIMonitorClass

  ''' <summary>
  ''' Simple check to make adapters higher up squeal louder while exiting.
  ''' </summary>
  Public ReadOnly Property AdapterCountChangedSinceStartup As Boolean
    Get
      Try
        ' AdapterCount is Nothing until Start finishes and again after Stop, so no change is
        ' reported in that window.
        If Not AdapterCount.HasValue Then Return False

        Dim oCaptureDeviceList As CaptureDeviceList = Nothing
        Try
          CaptureDeviceList.Instance.Refresh()
          oCaptureDeviceList = CaptureDeviceList.Instance
        Catch ex As Exception
          ' A "npf is not running." failure counts as zero devices. Any other error ends in the
          ' outer catch, which returns False.
          If ex.Message.ToLower.Contains("npf is not running.") Then
            oCaptureDeviceList = Nothing
          Else
            Throw
          End If
        End Try

        Dim lDeviceDescriptions As New List(Of String)
        If oCaptureDeviceList IsNot Nothing Then
          For Each oICaptureDevice As ICaptureDevice In oCaptureDeviceList
            If TypeOf oICaptureDevice Is LibPcap.LibPcapLiveDevice AndAlso IsNetworkCard(oICaptureDevice) Then
              lDeviceDescriptions.Add(oICaptureDevice.Description)
            End If
          Next oICaptureDevice
        End If
        If lDeviceDescriptions.Count = 1 Then
          hLog.LogDebug("VOIP: Found " & lDeviceDescriptions.Count.ToString & " Network Card.")
        Else
          hLog.LogDebug("VOIP: Found " & lDeviceDescriptions.Count.ToString & " Network Cards.")
        End If

        ' AdapterCount counts every WinPcap device seen at Start, including ignored ones, so it is
        ' compared with the count of all WinPcap devices here.
        If lDeviceDescriptions.Count <> AdapterCount Then
          ' Additions and removals are matched by description against monitored adapters only.
          ' These logs are informational, and True is returned whenever the totals differ.
          Dim aMonitoredDescriptions() As String = (From oEthernetMonitorAdapter As EthernetMonitorAdapter In oEthernetMonitor.Adapters Select oEthernetMonitorAdapter.NetworkDeviceDescription).ToArray
          For Each sDD As String In lDeviceDescriptions
            If Not aMonitoredDescriptions.Contains(sDD) Then
              hLog.LogNormal("Info: VOIP: Network Card " & sDD & " detected as added by Windows.")
            End If
          Next sDD
          For Each sDD As String In aMonitoredDescriptions
            If Not lDeviceDescriptions.Contains(sDD) Then
              hLog.LogNormal("Info: VOIP: Network Card " & sDD & " detected as removed by Windows.")
            End If
          Next sDD
          Return True
        Else
          Return False
        End If
      Catch ex As Exception
        hLog.LogNormal("Error: VOIP: EthernetMonitor: AdapterCountChangedSinceStartup(): " & ex.Message & ".")
        Return False
      End Try
    End Get
  End Property
  Public Sub Start()
    Dim sPcapVersion As String = String.Empty
    Try
      ' Stopping first keeps a repeated Start from monitoring an adapter twice, and resets
      ' AdapterCount and the alarms.
      Me.Stop()

      sPcapVersion = Pcap.Version
      If sPcapVersion.Contains("not available") Then
        hLog.LogNormal("Info: VOIP: EthernetMonitor: Start(): WinPcap/Npcap version information not available. You should check the version and consider upgrading.  The query for version information is available in versions after WinPcap 4.1.3.")
        gAlarms.[Set]("VOIPError", "Error: PelvoLio VoIP support will not run while WinPcap/Npcap is not installed, improperly set up, or when WinPcap/Npcap has been damaged.  Installing or reinstalling Wireshark will usually fix WinPcap/Npcap problems.", 1)
      Else
        ' A version text like "WinPcap version a.b (WpdPack)" is reduced to "a.b" for the log.
        If sPcapVersion.StartsWith("WinPcap version ", StringComparison.CurrentCultureIgnoreCase) Then sPcapVersion = sPcapVersion.Remove(0, "WinPcap version ".Length).Trim

        If sPcapVersion.Contains("(WpdPack)") Then sPcapVersion = sPcapVersion.Split(CChar("("))(0).Trim

        hLog.LogNormal("Info: VOIP: EthernetMonitor: Start(): WinPcap/Npcap library version: " & sPcapVersion & ".")
        hLog.LogNormal("Info: VOIP: EthernetMonitor: Start(): SharpPcap library version: " & Pcap.SharpPcapVersion.ToString & ".")


        Dim Assembly_PacketDotNet As System.Reflection.Assembly
        Assembly_PacketDotNet = System.Reflection.Assembly.GetAssembly(GetType(PacketDotNet.Packet))
        hLog.LogNormal("Info: VOIP: EthernetMonitor: Start(): PacketDotNet library version: " & Assembly_PacketDotNet.GetName.Version.ToString & ".")

        ' The WMI monitor must run before Extensions.Caption and FriendlyDescription are called
        ' below, or they throw. There is WMI only on Windows; elsewhere they need none.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then oWMIMonitor.Start()

        Dim oCaptureDeviceList As CaptureDeviceList = Nothing
        Try
          CaptureDeviceList.Instance.Refresh()
          oCaptureDeviceList = CaptureDeviceList.Instance
        Catch ex As Exception
          If ex.Message.ToLower.Contains("npf is not running.") Then
            oCaptureDeviceList = Nothing
          Else
            Throw
          End If
        End Try

        ' Only Windows captures through the NPF service; elsewhere libpcap needs none.
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
        Try
          ' When no service named NPF exists, creating the controller or reading Status throws.
          ' The catch treats that as not installed.
          Dim oSC As New System.ServiceProcess.ServiceController("NPF")
          Select Case oSC.Status
            Case ServiceProcess.ServiceControllerStatus.StopPending
              hLog.LogNormal("Info: VOIP: EthernetMonitor: Start(): Packet.dll (aka npf.sys) service is not running.  This is installed with WinPcap/Npcap.  Unable to monitor Network adapters.")
              gAlarms.[Set]("VOIPError", "Error: PelvoLio VoIP support will not run while WinPcap/Npcap is not running.  This is typically caused by installing conflicting software.  You may need to uninstall all sniffers and reinstall Wireshark to restore working order to WinPcap/Npcap.", 1)
              ' Setting AdapterCount to 0 rather than Nothing lets AdapterCountChangedSinceStartup
              ' report a card appearing later.
              AdapterCount = 0
              hLog.LogDebug("VOIP: Found " & AdapterCount.ToString & " usable Network Cards.")
              Exit Sub
          End Select
        Catch Ex As Exception
          hLog.LogNormal("Info: VOIP: EthernetMonitor: Start(): Packet.dll (aka npf.sys) service is not installed.  This is installed with WinPcap/Npcap.  Unable to monitor Network adapters.")
          gAlarms.[Set]("VOIPError", "Error: PelvoLio VoIP support will not run while WinPcap/Npcap is not running.  This is typically caused by installing conflicting software.  You may need to uninstall all sniffers and reinstall Wireshark to restore working order to WinPcap/Npcap.", 1)
          AdapterCount = 0
          hLog.LogDebug("VOIP: Found " & AdapterCount.ToString & " usable Network Cards.")
          Exit Sub
        End Try
        End If

        If oCaptureDeviceList Is Nothing OrElse oCaptureDeviceList.Count = 0 Then
          hLog.LogNormal("Info: VOIP: EthernetMonitor: Start(): No monitoring is possible as no Network Adapters can be found.  Waiting for Network Card to be installed.")
          AdapterCount = 0
          hLog.LogDebug("VOIP: No monitoring is possible as no Network Adapters can be found.")
          gAlarms.[Set]("NoNICs", "Error: PelvoLio VoIP support will not run as no Network Cards are available to monitor network traffic.", 1)
        Else

          Dim iCardCount As Integer = 0
          For Each oICaptureDevice As ICaptureDevice In oCaptureDeviceList
            If TypeOf oICaptureDevice Is LibPcap.LibPcapLiveDevice AndAlso IsNetworkCard(oICaptureDevice) Then
              ' WAN miniport adapters are counted but never monitored, so the total still matches
              ' what AdapterCountChangedSinceStartup compares against.
              If Extensions.Caption(CType(oICaptureDevice, LibPcap.LibPcapLiveDevice)).ToLower.Contains("wan miniport") Then
                Dim sFriendlyDescription As String = Extensions.FriendlyDescription(CType(oICaptureDevice, LibPcap.LibPcapLiveDevice))
                hLog.LogNormal("Info: VOIP: Ignoring '" & sFriendlyDescription & "' because it's probably not relevant.")
                iCardCount += 1
              Else
                ' When AdaptersSelected is Nothing, every non-WAN adapter is monitored. Entries
                ' are names without the "\Device\NPF_" prefix, the same form AvailableDeviceNames
                ' returns as keys.
                If My.Settings.AdaptersSelected Is Nothing OrElse (My.Settings.AdaptersSelected IsNot Nothing AndAlso My.Settings.AdaptersSelected.Contains(oICaptureDevice.Name.Replace("\Device\NPF_", ""))) Then
                  Try
                    Dim oEthernetMonitorAdapter As New EthernetMonitorAdapter(CType(oICaptureDevice, LibPcap.LibPcapLiveDevice))
                    oEthernetMonitorAdapter.Start()
                    hLog.LogNormal("Info: VOIP: Monitoring " & oEthernetMonitorAdapter.FullDeviceDescription & ".")
                    Adapters.Add(oEthernetMonitorAdapter)
                    iCardCount += 1
                  Catch ex As Exception
                    ' The device could have been disconnected, or capture is not allowed
                    hLog.LogNormal("Info: VOIP: Unable to monitor " & oICaptureDevice.Name & ": " & ex.Message & ".")
                  End Try
                Else
                  Dim sFriendlyDescription As String = Extensions.FriendlyDescription(CType(oICaptureDevice, LibPcap.LibPcapLiveDevice))
                  hLog.LogNormal("Info: VOIP: Ignoring '" & sFriendlyDescription & "' because it's configured as not active.")
                  iCardCount += 1

                End If
              End If
            End If
          Next oICaptureDevice

          ' iCardCount includes ignored adapters, so the NoNICs alarm below is raised only when no
          ' WinPcap device was seen at all.
          AdapterCount = iCardCount
          If AdapterCount = 1 Then
            hLog.LogDebug("VOIP: Found " & AdapterCount.ToString & " Network Card.")
          Else
            hLog.LogDebug("VOIP: Found " & AdapterCount.ToString & " Network Cards.")
          End If
          If iCardCount = 0 Then
            gAlarms.[Set]("NoNICs", "Error: PelvoLio VoIP support will not run as no Network Cards are available to monitor network traffic.", 1)
          Else
            gAlarms.Clear("NoNICs")
          End If
        End If
      End If
    Catch ex As Exception
      ' Driver load failures are recognised only by message text, so a change in that text stops
      ' the VOIPError alarm.
      If ex.Message.Contains("Loading a file from protected directory") OrElse ex.Message.Contains("Failed to windowsload Packet library") Then gAlarms.[Set]("VOIPError", "Error: PelvoLio VoIP support will not run while WinPcap/Npcap is not installed, improperly set up, or when WinPcap/Npcap has been damaged.  Installing or reinstalling Wireshark will usually fix WinPcap/Npcap problems.", 1)
      hLog.LogNormal("Error: VOIP: EthernetMonitor: Start(): " & ex.Message & ".")
      ' AdapterCount is 0 after any failure, which lets a later device count report a change.
      AdapterCount = 0
      hLog.LogDebug("VOIP: Found " & AdapterCount.ToString & " usable Network Cards.")
    Finally
      ' The SIPREC, CDC and Mitel listeners keep their calls in the one adapter, so without a card
      ' that can be monitored an adapter without capture holds them.
      If Adapters.Count = 0 Then Adapters.Add(New EthernetMonitorAdapter(Nothing))
    End Try
  End Sub
  Public Sub [Stop]()
    Try
      If Me.Adapters IsNot Nothing Then
        ' Every adapter gets StopBegin before Stop runs on any of them. Keep these as two separate
        ' loops to preserve that order.
        For Each oEthernetMonitorAdapater As EthernetMonitorAdapter In Me.Adapters
          oEthernetMonitorAdapater.StopBegin()
        Next oEthernetMonitorAdapater
      End If
      If Me.Adapters IsNot Nothing Then
        For Each oEthernetMonitorAdapater As EthernetMonitorAdapter In Me.Adapters
          oEthernetMonitorAdapater.Stop()
        Next oEthernetMonitorAdapater
        Me.Adapters.Clear()
      End If
      ' Back to Nothing, so AdapterCountChangedSinceStartup returns False until the next Start.
      AdapterCount = Nothing
      oWMIMonitor.Stop()
      ' Alarms are cleared here so that only conditions found by the next Start are raised again.
      gAlarms.Clear("VOIPError")
      gAlarms.Clear("NoNICs")
      GC.Collect()
    Catch ex As Exception
      hLog.LogNormal("Error: VOIP: EthernetMonitor: Stop(): " & ex.Message & ".")
    End Try
  End Sub
  ''' <summary>
  ''' DeviceNames may be blank
  ''' </summary>
  ''' <summary>
  ''' A card of this machine has an address; libpcap's pseudo devices (any, nflog, D-Bus, ...) have none.
  ''' </summary>
  Private Shared Function IsNetworkCard(oICaptureDevice As ICaptureDevice) As Boolean
    Return CType(oICaptureDevice, LibPcap.LibPcapLiveDevice).Addresses.Count > 0
  End Function
  Public Shared Function AvailableDeviceNames() As KeyValuePair(Of String, String)()
    Dim oCaptureDeviceList As CaptureDeviceList = Nothing
    Dim Devices As New List(Of KeyValuePair(Of String, String))

    Try
      Try
        CaptureDeviceList.Instance.Refresh()
        oCaptureDeviceList = CaptureDeviceList.Instance
      Catch ex As Exception
        If ex.Message.ToLower.Contains("npf is not running.") Then
          oCaptureDeviceList = Nothing
        Else
          Throw
        End If
      End Try

      If oCaptureDeviceList Is Nothing Then
        gAlarms.[Set]("NoNICs", "Error: PelvoLio VoIP support will not run as no Network Cards are available to monitor network traffic.", 1)
        Return Devices.ToArray
      ElseIf oCaptureDeviceList.Count < 1 Then
        gAlarms.[Set]("NoNICs", "Error: PelvoLio VoIP support will not run as no Network Cards are available to monitor network traffic.", 1)
        Return Devices.ToArray
      Else
        ' NoNICs is cleared once any device exists, even if every device later turns out to be a
        ' WAN miniport.
        gAlarms.Clear("NoNICs")
        For Each oICaptureDevice As ICaptureDevice In oCaptureDeviceList.ToArray
          If TypeOf oICaptureDevice Is LibPcap.LibPcapLiveDevice AndAlso IsNetworkCard(oICaptureDevice) Then
            Dim sDeviceDescription As String = Extensions.FriendlyDescription(CType(oICaptureDevice, LibPcap.LibPcapLiveDevice))
            If Not Extensions.Caption(CType(oICaptureDevice, LibPcap.LibPcapLiveDevice)).ToLower.Contains("wan miniport") Then
              Devices.Add(New KeyValuePair(Of String, String)(oICaptureDevice.Name.Replace("\Device\NPF_", ""), sDeviceDescription))
            End If
          End If
        Next oICaptureDevice
        Return Devices.ToArray
      End If
    Catch ex As Exception
      If ex.Message.Contains("Loading a file from protected directory") OrElse ex.Message.Contains("Failed to windowsload Packet library") Then gAlarms.[Set]("VOIPError", "Error: PelvoLio VoIP support will not run while WinPcap/Npcap is not installed, improperly set up, or when WinPcap/Npcap has been damaged.  Installing or reinstalling Wireshark will usually fix WinPcap/Npcap problems.", 1)
      hLog.LogNormal("Error: VOIP: EthernetMonitor: AvailableDeviceNames(): " & ex.Message & ".")
      Return Devices.ToArray
    End Try
  End Function
  Public ReadOnly Property CallsToday As Long
    Get
      ' Adapters without a packet processor or call list add nothing. Any exception returns 0 for
      ' the whole total rather than a partial sum.
      Try

        If Adapters Is Nothing Then Return CLng(0)

        Dim iCallsToday As Long = CLng(0)
        For Each oEthernetMonitorAdapter As EthernetMonitorAdapter In Adapters
          If oEthernetMonitorAdapter.oPacketProcessor IsNot Nothing Then
            If oEthernetMonitorAdapter.oPacketProcessor.oCalls IsNot Nothing Then
              iCallsToday = iCallsToday + oEthernetMonitorAdapter.oPacketProcessor.oCalls.TotalToday
            End If
          End If
        Next oEthernetMonitorAdapter
        Return iCallsToday
      Catch ex As Exception
        hLog.LogNormal("Error: VOIP: EthernetMonitor: CallsToday(): " & ex.Message & ".")
        Return CLng(0)
      End Try
    End Get
  End Property
  Public ReadOnly Property CallsCurrentlyRecording As Long
    Get
      ' Sums the in-progress count of each adapter. The null checks and the 0 on error work the
      ' same way as in CallsToday.
      Try
        If Adapters Is Nothing Then Return CLng(0)

        Dim iCount As Long = CLng(0)
        For Each oEthernetMonitorAdapter As EthernetMonitorAdapter In Adapters
          If oEthernetMonitorAdapter.oPacketProcessor IsNot Nothing Then
            If oEthernetMonitorAdapter.oPacketProcessor.oCalls IsNot Nothing Then
              iCount = iCount + oEthernetMonitorAdapter.oPacketProcessor.oCalls.InProgress
            End If
          End If
        Next oEthernetMonitorAdapter
        Return iCount
      Catch ex As Exception
        hLog.LogNormal("Error: VOIP: EthernetMonitor: CallsCurrentlyRecording(): " & ex.Message & ".")
        Return CLng(0)
      End Try
    End Get
  End Property
  Public ReadOnly Property CallsUsingMediaEndpoints(ByVal SourceMediaPoints() As KeyValuePair(Of String, Integer), ByVal DestinationMediaPoints() As KeyValuePair(Of String, Integer)) As Long
    Get
      ' The endpoint filters are passed unchanged to each adapter's call list, and the per-adapter
      ' counts are added together.
      Try
        If Adapters Is Nothing Then Return CLng(0)

        Dim iCount As Long = CLng(0)
        For Each oEthernetMonitorAdapter As EthernetMonitorAdapter In Adapters
          If oEthernetMonitorAdapter.oPacketProcessor IsNot Nothing Then
            If oEthernetMonitorAdapter.oPacketProcessor.oCalls IsNot Nothing Then
              iCount = iCount + oEthernetMonitorAdapter.oPacketProcessor.oCalls.CallsUsingMediaEndpoints(SourceMediaPoints, DestinationMediaPoints)
            End If
          End If
        Next oEthernetMonitorAdapter
        Return iCount
      Catch ex As Exception
        hLog.LogNormal("Error: VOIP: EthernetMonitor: CallsUsingMediaEndpoints(): " & ex.Message & vbCrLf & ex.StackTrace & ".")
        Return CLng(0)
      End Try
    End Get
  End Property


  Public Function FindCallPartyByPhoneNumber(ByVal sPhonenumber As String) As CallPartyClass
    Try
      If Adapters Is Nothing Then Return Nothing

      ' Adapters are searched in list order and the first match is returned. If no adapter has the
      ' number, the result is Nothing.
      For Each oEthernetMonitorAdapter As EthernetMonitorAdapter In Adapters
        Dim oCallPartyClass As CallPartyClass = oEthernetMonitorAdapter.FindCallPartyByPhoneNumber(sPhonenumber)
        If oCallPartyClass IsNot Nothing Then
          Return oCallPartyClass
        End If
      Next oEthernetMonitorAdapter
      Return Nothing
    Catch ex As Exception
      hLog.LogNormal("Error: VoIP: EthernetMonitor: FindCallPartyByPhoneNumber(): " & ex.Message & vbCrLf & ex.StackTrace & ".")
      Return Nothing
    End Try
  End Function
End Class
