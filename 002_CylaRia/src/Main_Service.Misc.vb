Public Module Extensions
  ''' <summary>
  ''' Speed up reading the device description.
  '''    SharpPcap, PacketDotNet and WinPcapDevice have no fields to hold the friendly description, and WMI is slow.  
  ''' So dump the information into a variable.
  ''' </summary>
  Public Function FriendlyDescription(ByVal oDevice As SharpPcap.LibPcap.LibPcapLiveDevice) As String
    ' Both lookups need oEthernetMonitor.oWMIMonitor, which EthernetMonitor.Start sets running
    ' before it enumerates devices. Before that this throws. Errors are logged and rethrown so
    ' callers still see them.
    Try
      If oDevice Is Nothing Then Throw New ArgumentNullException(NameOf(oDevice))
      ' Outside Windows a device name holds no GUID and there is no WMI: libpcap's description serves.
      If Not oDevice.Name.Contains("{") Then Return If(String.IsNullOrEmpty(oDevice.Description), oDevice.Name, oDevice.Description)
      If oEthernetMonitor Is Nothing OrElse oEthernetMonitor.oWMIMonitor Is Nothing Then Throw New Exception("WMIMonitor called before EthernetMonitor has been started.")
      Return oEthernetMonitor.oWMIMonitor.GetFriendlyDescription(GUID(oDevice))
    Catch ex As Exception
      hLog.LogNormal("Error: VOIP: Extensions: FriendlyDescription(): " & ex.Message & ".")
      Throw
    End Try
  End Function
  Public Function Caption(ByVal oDevice As SharpPcap.LibPcap.LibPcapLiveDevice) As String
    Try
      If oDevice Is Nothing Then Throw New ArgumentNullException(NameOf(oDevice))
      If Not oDevice.Name.Contains("{") Then Return FriendlyDescription(oDevice)
      If oEthernetMonitor Is Nothing OrElse oEthernetMonitor.oWMIMonitor Is Nothing Then Throw New Exception("WMIMonitor called before EthernetMonitor has been started.")
      Return oEthernetMonitor.oWMIMonitor.GetCaption(GUID(oDevice))
    Catch ex As Exception
      hLog.LogNormal("Error: VOIP: Extensions: Caption(): " & ex.Message & ".")
      Throw
    End Try
  End Function
  Public Function GUID(ByVal oDevice As SharpPcap.LibPcap.LibPcapLiveDevice) As System.Guid
    Dim sGuid As String = String.Empty : Dim oGuid As System.Guid = System.Guid.Empty
    Try
      If oDevice Is Nothing Then Throw New ArgumentNullException(NameOf(oDevice))

      ' Only names with braces are accepted. For a name like "\Device\NPF_{X}", the text
      ' FindString returns between the braces is rewrapped as "{X}" and parsed. Text that is not a
      ' Guid makes the constructor throw, and that is logged and rethrown.
      If oDevice.Name.Contains("{") AndAlso oDevice.Name.Contains("}") Then
        Return New System.Guid("{" &
                          FindString(oDevice.Name, "{", "}") &
                          "}")
      Else
        Throw New Exception("Unable to find a Guid within this name: " & oDevice.Name)
      End If
    Catch ex As Exception
      hLog.LogNormal("Error: VOIP: Extensions: GUID(): " & ex.Message & ".")
      Throw
    End Try
  End Function
End Module
