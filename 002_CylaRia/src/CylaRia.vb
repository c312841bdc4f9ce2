' Watches the machine from two background threads and computes a hash over registration records.
' MachineMonitorClass runs a loop that re-resolves the local IP address and the SIPREC endpoint
' address every five minutes, or at once when bDetectNow is set. The same loop checks every ten
' seconds whether the logging drive has less than 2048 MB free and, if so, switches PCAP writing
' off. WMIMonitorClass queries Win32_NetworkAdapter once on the caller's thread in Start and then
' about once a minute on its own thread, swapping the results into a locked list that the lookup
' functions search by GUID. Each class's Start calls Stop first, so a repeated Start replaces the
' running thread instead of adding one.
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports LumiSoft.Net.STUN.Client
Imports Aliasing

''' <summary>
''' Extension helpers for arrays of registration records.
''' </summary>
Public Module RegistrationsHelperModule

    ''' <summary>
    ''' Joins MACAddress, IPAddress, PhoneNumber, DisplayName and UserAgent of each record in array
    ''' order, ends each record with '|', and returns the string's hash code as hex. No expiry field
    ''' goes into the string, so records that differ only in expiry give the same value. A Nothing
    ''' or empty array gives String.Empty.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function HashWithoutExpires(oRegistrations As RegistrationsClass.RegistrationClass()) As String

    Try

            If oRegistrations Is Nothing OrElse oRegistrations.Length = 0 Then Return String.Empty

            Dim sBuilt As String = String.Empty

            For Each oRegistration As RegistrationsClass.RegistrationClass In oRegistrations

                ' Record order matters: the same records in a different order build a different
                ' string and, usually, a different hash.
                sBuilt &= oRegistration.MACAddress & oRegistration.IPAddress & oRegistration.PhoneNumber & oRegistration.DisplayName & oRegistration.UserAgent & "|"

            Next

            ' Int32.ToString("X") gives uppercase hex without padding, e.g. 255 gives 'FF'. A
            ' negative hash comes out as eight digits in two's complement form.
            Return sBuilt.GetHashCode().ToString("X")

        Catch ex As Exception
            hLog.LogNormal("Exception in RegistrationsHelperModule.HashWithoutExpires: " & ex.Message)
            ' The exception is logged and then rethrown, so callers still see it; for example, a
            ' Nothing element in the array fails on its first field access.
            Throw
        End Try

    End Function

End Module

''' <summary>
''' Owns one worker thread that keeps LocalMachineIPAddress and SIPRECEndpointIPAddress current and
''' turns PCAP logging off when disk space runs low.
''' </summary>
Public NotInheritable Class MachineMonitorClass

    ''' <summary>
    ''' Worker thread reference; Nothing means no worker is running, and Stop returns early in that
    ''' case.
    ''' </summary>
    Private _t As Thread = Nothing

    ''' <summary>
    ''' Polled by the worker at the top of each pass and between its 100 ms sleeps. Stop sets it,
    ''' and Start clears it before launching a new thread.
    ''' </summary>
    Private Property RequestStop As Boolean = False
    ''' <summary>
    ''' Set from outside to force the address step on the next pass, whatever the five-minute
    ''' schedule says. The worker clears it when it acts on it.
    ''' </summary>
    Public Property bDetectNow As Boolean = False

    Private _LocalMachineIPAddress As String = String.Empty
    Public Property LocalMachineIPAddress As String
        Get
            Return _LocalMachineIPAddress
        End Get
        Set(value As String)
            ' Only a real change is stored and logged, so the loop's repeated assignments every
            ' five minutes write nothing to the log when the address stays the same.
            If _LocalMachineIPAddress <> value Then
                _LocalMachineIPAddress = value
                If value.Length = 0 Then hLog.LogDebug("MachineMonitorClass.LocalMachineIPAddress was reset")
                If value.Length <> 0 Then hLog.LogDebug("MachineMonitorClass.LocalMachineIPAddress set to '" & _LocalMachineIPAddress & "'")
            End If
        End Set
    End Property

    Private _SIPRECEndpointIPAddress As String = String.Empty
    Public Property SIPRECEndpointIPAddress As String
        Get
            Return _SIPRECEndpointIPAddress
        End Get
        Set(value As String)
            ' Same change-only rule as LocalMachineIPAddress, for the address used for the SIPREC
            ' endpoint.
            If _SIPRECEndpointIPAddress <> value Then
                _SIPRECEndpointIPAddress = value
                If value.Length = 0 Then hLog.LogDebug("MachineMonitorClass.SIPRECEndpointIPAddress was reset")
                If value.Length <> 0 Then hLog.LogDebug("MachineMonitorClass.SIPRECEndpointIPAddress set to '" & _SIPRECEndpointIPAddress & "'")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stops any existing worker, then resolves the local address on the calling thread so both
    ''' properties are filled before the worker's first pass. A failure while resolving is logged,
    ''' and the worker is started anyway.
    ''' </summary>
    Public Sub Start()

        Try

            [Stop]()

            Try
                Dim sIPAddress As String = GetLocalMachineIPAddress()
                hLog.LogNormal("AUTO:  Using IP address " & sIPAddress & " for management, SIP, and RTP connections")
                LocalMachineIPAddress = sIPAddress
                SIPRECEndpointIPAddress = sIPAddress
            Catch ex As Exception
                hLog.LogNormal("Exception in MachineMonitorClass.Start: " & ex.Message)
            End Try

            ' Stop left this flag True, so it must be reset here; otherwise the new thread would
            ' exit on its first check.
            RequestStop = False

            _t = New Thread(AddressOf tmrMain)
            ' Any exception raised while naming the thread is ignored, and the start goes ahead.
            Try : _t.Name = "MachineMonitorClass.Main" : Catch : End Try
            _t.Start()
            _t.Priority = ThreadPriority.Normal

        Catch ex As Exception
            hLog.LogNormal("Exception in MachineMonitorClass.Start: " & ex.Message & " --- " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Signals the worker, then blocks, polling every 10 ms, until the thread reports Stopped. An
    ''' idle worker notices the flag within about 100 ms, but a pass already in progress, such as
    ''' one waiting on a STUN query, finishes first.
    ''' </summary>
    Public Sub [Stop]()

        Try

            If _t Is Nothing Then Return
            hLog.LogDebug("AUTO:  Stopping MachineMonitorClass...")

            RequestStop = True

            ' Any exception while polling the thread state is swallowed, and the reference is
            ' cleared anyway.
            Try : While _t.ThreadState <> ThreadState.Stopped : Thread.Sleep(10) : End While : Catch : End Try
            _t = Nothing

        Catch ex As Exception
            hLog.LogNormal("Exception in MachineMonitorClass.Stop: " & ex.Message & " --- " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Each pass runs the address step if it is due, then the disk-space step if it is due, then
    ''' sleeps about one second.
    ''' </summary>
    Private Sub tmrMain()

        ' Both timestamps hold the next due time. DateDiff(now, due) is the
        ' seconds still to wait: due in 180 s gives 180, so the step is skipped. MinValue gives a
        ' negative value, so both steps run on the first pass. If the clock moves back so the gap
        ' exceeds the interval, the step runs at once.
        Dim nextRunLocalAddress As DateTime = DateTime.MinValue
        Dim nextRunPcapDiskSpace As DateTime = DateTime.MinValue

        Try

            hLog.LogDebug("AUTO:  MachineMonitorClass thread starting")

            While RequestStop = False

                '1. Obtain the local machine IP address every 5 minutes
                If bDetectNow = False AndAlso DateDiff(DateInterval.Second, DateTime.UtcNow, nextRunLocalAddress) >= 0 AndAlso DateDiff(DateInterval.Second, DateTime.UtcNow, nextRunLocalAddress) <= TimeSpan.FromMinutes(5).TotalSeconds Then GoTo SkipLocalAddress

                ' Cleared before detection starts, so a request that arrives during this pass
                ' causes exactly one more detection on the next pass.
                bDetectNow = False

                ' A Nothing setting fails both of the tests below and falls through to the final
                ' Else branch.
                Dim sTmp As String = SettingsAccess.Settings.SIPRECEndpointIPAddress

                ' An empty setting means use the local address. "STUN" means ask a public STUN
                ' server. Any other value is used as given.
                If sTmp IsNot Nothing AndAlso sTmp.Length = 0 Then

                    SIPRECEndpointIPAddress = GetLocalMachineIPAddress()

                ElseIf sTmp IsNot Nothing AndAlso sTmp = "STUN" Then

                    Try
                        ' A new UDP socket is bound to any local address on an OS-chosen port
                        ' (port 0) and handed to the STUN client for the query.
                        Dim detectSocket As New System.Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                        detectSocket.Bind(New IPEndPoint(System.Net.IPAddress.Any, 0))
                        Dim result = STUN_Client.Query("stun.l.google.com", 19302, detectSocket)

                        ' When UDP is blocked, no public address can be learned, so the local
                        ' address is used instead. If any exception occurs,
                        ' SIPRECEndpointIPAddress keeps its previous value until the next run five
                        ' minutes later.
                        If result.NetType = STUN_NetType.UdpBlocked Then
                            'We may be behind a firewall and UDP is blocked.
                            hLog.LogDebug("UDP blocked, not Internet connectivity.")
                            SIPRECEndpointIPAddress = GetLocalMachineIPAddress()
                        Else
                            'Log some info about our public address
                            Dim res As IPEndPoint = result.PublicEndPoint
                            hLog.LogNormal("Using external detected IP of " & res.Address.ToString() & " for built in external SIPREC endpoint IP.")
                            SIPRECEndpointIPAddress = res.Address.ToString()
                        End If
                    Catch ex As Exception
                        hLog.LogNormal("AUTO: Exception during public IP address detection check:  " & ex.Message)
                    End Try

                Else

                    SIPRECEndpointIPAddress = SettingsAccess.Settings.SIPRECEndpointIPAddress

                End If

                ' The local address is read again on every address pass. This log line fires only
                ' when the address changed, in addition to the property's own debug line.
                Dim sTmp2 As String = GetLocalMachineIPAddress()
                If sTmp2 <> LocalMachineIPAddress Then LocalMachineIPAddress = sTmp2 : hLog.LogNormal("AUTO:  Using IP address " & LocalMachineIPAddress & " for management, SIP, and RTP connections")

                ' Scheduled only after the step has run. The skip test above needs this value to
                ' lie no more than five minutes ahead.
                nextRunLocalAddress = DateTime.UtcNow.AddMinutes(5)

SkipLocalAddress:

                '2. Verify enough disk space is available (if we are using PCAP logging) every 10 seconds
                If DateDiff(DateInterval.Second, DateTime.UtcNow, nextRunPcapDiskSpace) >= 0 AndAlso DateDiff(DateInterval.Second, DateTime.UtcNow, nextRunPcapDiskSpace) <= TimeSpan.FromSeconds(10).TotalSeconds Then GoTo SkipPcapDisk

                ' When both PCAP settings are off, nextRunPcapDiskSpace is not advanced, so this
                ' test is evaluated again on every pass, about once a second.
                If SettingsAccess.Settings.WritePcapVoIP OrElse SettingsAccess.Settings.WritePcapOther Then

                    Try

                        Dim sLoggingDrive As String = String.Empty
                        ' An empty LoggingPath falls back to the logs folder under
                        ' gApplicationPath. Only the path root is measured, e.g. 'C:\' for
                        ' 'C:\data\logs\', so the result is the free space of the whole drive.
                        If SettingsAccess.Settings.LoggingPath.Length = 0 Then
                            sLoggingDrive = gApplicationPath & "\logs\PelvoLio3\"
                        Else
                            sLoggingDrive = SettingsAccess.Settings.LoggingPath
                        End If

                        ' The threshold is 2048 MB. For example, 1500 MB free turns both PCAP
                        ' settings off, and nothing in this loop turns them back on.
                        Dim iFreeSpaceMB As Int64 = GetAvailableFreeSpaceMB(System.IO.Path.GetPathRoot(sLoggingDrive))

                        If iFreeSpaceMB < 2048 Then
                            hLog.LogNormal("WARNING:  Disabling WritePcapVoIP and WritePcapOther since less than 2GB of disk space is available")
                            SettingsAccess.Settings.WritePcapOther = False
                            SettingsAccess.Settings.WritePcapVoIP = False
                        End If

                    Catch ex As Exception
                    End Try

                    ' Advanced even when the check threw, because the empty Catch swallows the
                    ' error; the next check comes ten seconds later.
                    nextRunPcapDiskSpace = DateTime.UtcNow.AddSeconds(10)

                End If

SkipPcapDisk:

                ' Sleeps up to one second in ten 100 ms slices and leaves early once RequestStop
                ' is set.
                For ix As Int32 = 1 To 10
                    If RequestStop Then Exit For
                    Thread.Sleep(100)
                Next ix

            End While

            hLog.LogDebug("MachineMonitorClass thread is exiting...")

        Catch ex As Exception
            hLog.LogNormal("Exception in MachineMonitorClass.Main: " & ex.Message & " --- " & ex.StackTrace)
        End Try

    End Sub

End Class

''' <summary>
''' Keeps a snapshot of the Win32_NetworkAdapter entries, refreshed by a lowest-priority thread, and
''' answers lookups by adapter GUID from that snapshot.
''' </summary>
Public Class WMIMonitorClass

    ''' <summary>
    ''' Serves both as the data and as the lock object. Every reader and the refresh lock it, and
    ''' the field itself is never reassigned.
    ''' </summary>
    Private _Adapters As New List(Of NetworkAdapter)

    ''' <summary>
    ''' One adapter row. guid stays Guid.Empty when no GUID was matched by ServiceName.
    ''' </summary>
    Public Class NetworkAdapter
        Public Property guid As Guid = New Guid
        Public Property name As String = String.Empty
        Public Property hardware As String = String.Empty
        Public Property linkstatus As String = String.Empty
        Public Property macaddress As String = String.Empty
        Public Property caption As String = String.Empty
        Public Property physicaladapter As Boolean = False
        Public Property adaptertype As eAdapterType = eAdapterType.Ethernet
    End Class

    ''' <summary>
    ''' Values 0 to 13 match the numeric AdapterTypeID one to one; Unknown (14) collects every other
    ''' value.
    ''' </summary>
    Public Enum eAdapterType As Integer
        'http://msdn.microsoft.com/en-us/library/aa390828(v=VS.85).aspx
        'The type of physical media used by the first local area network (LAN) adapter.
        'The possible values are:
        Ethernet = 0
        TokenRing = 1
        FiberDistributedData = 2
        WideAreaNetwork = 3
        LocalTalk = 4
        EthernetUsingDIXheaderformat = 5
        ARCNET = 6
        ARCNET878point2 = 7
        ATM = 8
        Wireless = 9
        InfraredWireless = 10
        Bpc = 11
        CoWan = 12
        IEEE1394 = 13
        Unknown = 14 'Set to 14 for not-defined values not specified by http://msdn.microsoft.com/en-us/library/aa390828(v=VS.85).aspx
    End Enum

    Private t As Thread = Nothing
    ''' <summary>
    ''' Stop flag polled by Run; Stop sets it and Start clears it.
    ''' </summary>
    Public bRequestStop As Boolean = False

    ''' <summary>
    ''' Refreshes the list on the calling thread first, so lookups have data as soon as Start
    ''' returns. If that first refresh throws, the exception is rethrown and no thread is started.
    ''' </summary>
    Public Sub Start()

        Try

            [Stop]()
            PopulateAllMonitoredProperties() 'synchronous execution required first time

            bRequestStop = False
            t = New Thread(AddressOf Run)
            t.Name = "Windows Management Interface"
            t.Start()
            t.Priority = ThreadPriority.Lowest

        Catch ex As Exception
            hUploadLog.LogNormal("Exception in WMIMonitorClass.Start: " & ex.Message & " --- " & ex.StackTrace)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same wait-until-Stopped scheme as MachineMonitorClass.Stop, so a refresh in
    ''' progress completes before the thread ends.
    ''' </summary>
    Public Sub [Stop]()

        Try

            If t Is Nothing Then Return
            bRequestStop = True

            Try
                While t.ThreadState <> ThreadState.Stopped
                    Thread.Sleep(10)
                End While
            Catch : End Try
            t = Nothing

        Catch ex As Exception
            hUploadLog.LogNormal("Exception in WMIMonitorClass.Stop: " & ex.Message & " --- " & ex.StackTrace)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' lastrun starts at MinValue, so the first pass sees a huge elapsed time and refreshes again
    ''' right after the refresh Start already did.
    ''' </summary>
    Public Sub Run()

        Dim lastrun As DateTime = DateTime.MinValue

        Try

            hUploadLog.LogDebug("AUTO:  WMIMonitor thread starting")
            While bRequestStop = False

                ' A negative elapsed time, which happens when the clock moves back, also triggers
                ' a refresh. Otherwise the loop waits until more than 60 seconds have passed.
                If (DateTime.UtcNow - lastrun).TotalSeconds < 0 OrElse (DateTime.UtcNow - lastrun).TotalSeconds > 60 Then

                    ' A refresh that throws ends the loop and the thread. The Catch below logs the
                    ' error, and the list keeps its last contents.
                    Call PopulateAllMonitoredProperties() : lastrun = DateTime.UtcNow

                End If

                For ix As Int32 = 1 To 10
                    If bRequestStop Then Exit For
                    Thread.Sleep(100)
                Next ix

            End While

            hLog.LogDebug("WMIMonitor thread is exiting")

        Catch ex As ThreadAbortException
        Catch ex As Exception
            hLog.LogNormal("Exception in WMIMonitor.Run: " & ex.Message & " --- " & ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a ServiceName to GUID map from root\CIMV2, then joins it to the adapter details, also
    ''' from root\CIMV2, by ServiceName. A repeated ServiceName makes Dictionary.Add throw, and
    ''' the shared list then keeps its previous contents.
    ''' </summary>
    Private Sub PopulateAllMonitoredProperties()

        Dim xManagementObjectSearcher As System.Management.ManagementObjectSearcher = Nothing
        Dim xManagementObject As System.Management.ManagementObject

        Dim newCollection As New List(Of NetworkAdapter)
        Dim newGuidCollection As New Dictionary(Of String, Guid)
        ' Start point for the refresh duration written to the log.
        Dim startTime As DateTime = DateTime.UtcNow

        Try

            ' First pass: builds the ServiceName-to-GUID map, with a Nothing ServiceName becoming
            ' an empty key. New Guid on a Nothing GUID value throws and aborts the whole refresh.
            xManagementObjectSearcher = New System.Management.ManagementObjectSearcher("Select * From Win32_NetworkAdapter", "root\CIMV2")

            For Each xManagementObject In xManagementObjectSearcher.Get

                newGuidCollection.Add(If(CStr(xManagementObject.Properties("ServiceName").Value), String.Empty), New Guid(CStr(xManagementObject.Properties("GUID").Value)))

            Next

            ' A second, separate query over the same class reads the adapter details. Each row is
            ' tied back to the first pass only through its ServiceName.
            xManagementObjectSearcher = New System.Management.ManagementObjectSearcher("Select * From Win32_NetworkAdapter", "root\CIMV2")

            For Each xAdapterObject As System.Management.ManagementObject In xManagementObjectSearcher.Get

                Dim sServiceName As String = String.Empty
                Dim newAdapter As New NetworkAdapter

                ' CStr of a Nothing value gives Nothing, so text fields can hold Nothing. Note the
                ' mapping: hardware takes Caption, and caption takes DeviceID.
                newAdapter.name = CStr(xAdapterObject.Properties("Name").Value)
                newAdapter.hardware = CStr(xAdapterObject.Properties("Caption").Value)
                newAdapter.macaddress = CStr(xAdapterObject.Properties("MACAddress").Value)
                sServiceName = If(CStr(xAdapterObject.Properties("ServiceName").Value), String.Empty)
                newAdapter.caption = CStr(xAdapterObject.Properties("DeviceID").Value)
                newAdapter.physicaladapter = CBool(xAdapterObject.Properties("PhysicalAdapter").Value)

                ' AdapterTypeID values above 13 are stored as Unknown (14).
                Select Case CInt(xAdapterObject.Properties("AdapterTypeID").Value)
                    Case 0 : newAdapter.adaptertype = eAdapterType.Ethernet
                    Case 1 : newAdapter.adaptertype = eAdapterType.TokenRing
                    Case 2 : newAdapter.adaptertype = eAdapterType.FiberDistributedData
                    Case 3 : newAdapter.adaptertype = eAdapterType.WideAreaNetwork
                    Case 4 : newAdapter.adaptertype = eAdapterType.LocalTalk
                    Case 5 : newAdapter.adaptertype = eAdapterType.EthernetUsingDIXheaderformat
                    Case 6 : newAdapter.adaptertype = eAdapterType.ARCNET
                    Case 7 : newAdapter.adaptertype = eAdapterType.ARCNET878point2
                    Case 8 : newAdapter.adaptertype = eAdapterType.ATM
                    Case 9 : newAdapter.adaptertype = eAdapterType.Wireless
                    Case 10 : newAdapter.adaptertype = eAdapterType.InfraredWireless
                    Case 11 : newAdapter.adaptertype = eAdapterType.Bpc
                    Case 12 : newAdapter.adaptertype = eAdapterType.CoWan
                    Case 13 : newAdapter.adaptertype = eAdapterType.IEEE1394
                    Case Else : newAdapter.adaptertype = eAdapterType.Unknown
                End Select

                ' An adapter whose ServiceName is missing from the map keeps Guid.Empty.
                If newGuidCollection.ContainsKey(sServiceName) Then newAdapter.guid = newGuidCollection.Item(sServiceName)

                ' CInt of a Nothing value gives 0, so a missing status reads as Disconnected; for
                ' the same reason, a missing AdapterTypeID was mapped to Ethernet above.
                Dim linkstate As Int32 = CInt(xAdapterObject.Properties("NetConnectionStatus").Value)
                Select Case linkstate
                    Case 0 : newAdapter.linkstatus = "Disconnected"
                    Case 1 : newAdapter.linkstatus = "Connecting"
                    Case 2 : newAdapter.linkstatus = "Connected"
                    Case 3 : newAdapter.linkstatus = "Disconnecting"
                    Case 4 : newAdapter.linkstatus = "Hardware Not Present"
                    Case 5 : newAdapter.linkstatus = "Hardware Disabled"
                    Case 6 : newAdapter.linkstatus = "Hardware Malfunction"
                    Case 7 : newAdapter.linkstatus = "Media Disconnected"
                    Case 8 : newAdapter.linkstatus = "Authenticating"
                    Case 9 : newAdapter.linkstatus = "Authentication Succeeded"
                    Case 10 : newAdapter.linkstatus = "Authentication Failed"
                    Case 11 : newAdapter.linkstatus = "Invalid Address"
                    Case 12 : newAdapter.linkstatus = "Credentials Required"
                    ' Codes outside 0 to 12 keep their number in the text, e.g. 13 gives
                    ' 'Unknown:13'.
                    Case Else : newAdapter.linkstatus = "Unknown:" & linkstate.ToString
                End Select

                newCollection.Add(newAdapter)

            Next

            'this is the only routine allowed to write to the list
            SyncLock _Adapters
                ' Clear and AddRange run under the same lock the readers take, so a reader sees
                ' either the old list or the new one, never a half-filled list.
                _Adapters.Clear()
                _Adapters.AddRange(newCollection.ToArray)

                Dim lastRefreshElapsed As Int64 = CLng((DateTime.UtcNow - startTime).TotalMilliseconds)
                Dim sLogText As String = String.Empty
                sLogText = "AUTO:  WMI adapter refresh took "
                If _Adapters.Count = 1 Then
                    sLogText &= " milliseconds and " & _Adapters.Count.ToString & " Network Adapter was detected"
                Else
                    sLogText &= " milliseconds and " & _Adapters.Count.ToString & " Network Adapters were detected"
                End If

                If lastRefreshElapsed = 1 Then
                    hUploadLog.LogDebug(sLogText & " in " & lastRefreshElapsed.ToString("N0") & " millisecond")
                Else
                    hUploadLog.LogDebug(sLogText & " in " & lastRefreshElapsed.ToString("N0") & " milliseconds")
                End If

            End SyncLock

        Catch ex As Exception
            hUploadLog.LogNormal("Exception in WMIMonitorClass.PopulateAllMonitoredProperties: " & ex.Message & " --- " & ex.StackTrace)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Linear scan comparing GUIDs by their string form. It returns 'Name - Caption' of the first
    ''' match, or 'Unknown' if none matches. Passing Guid.Empty matches the first adapter that had
    ''' no GUID.
    ''' </summary>
    Public Function GetFriendlyDescription(oguid As Guid) As String

        SyncLock _Adapters
            For Each oItem As NetworkAdapter In _Adapters
                If oItem.guid.ToString = oguid.ToString Then Return oItem.name & " - " & oItem.hardware
            Next
        End SyncLock
        Return "Unknown"

    End Function

    ''' <summary>
    ''' Same lookup as GetFriendlyDescription, returning the link status text.
    ''' </summary>
    Public Function GetStatus(oguid As Guid) As String

        SyncLock _Adapters
            For Each oItem As NetworkAdapter In _Adapters
                If oItem.guid.ToString = oguid.ToString Then Return oItem.linkstatus
            Next
        End SyncLock
        Return "Unknown"

    End Function

    ''' <summary>
    ''' Same lookup, returning the MAC address, which may be Nothing for adapters that report none.
    ''' </summary>
    Public Function GetMACAddress(oguid As Guid) As String

        SyncLock _Adapters
            For Each oItem As NetworkAdapter In _Adapters
                If oItem.guid.ToString = oguid.ToString Then Return oItem.macaddress
            Next
        End SyncLock
        Return "Unknown"

    End Function

    ''' <summary>
    ''' Same lookup, returning the caption field, which holds the DeviceID.
    ''' </summary>
    Public Function GetCaption(oguid As Guid) As String

        SyncLock _Adapters
            For Each oItem As NetworkAdapter In _Adapters
                If oItem.guid.ToString = oguid.ToString Then Return oItem.caption
            Next
        End SyncLock
        Return "Unknown"

    End Function

    ''' <summary>
    ''' Returns the MAC of the first adapter that is flagged physical and has AdapterTypeID 0, or
    ''' String.Empty when there is none. The lock keeps the refresh from swapping the list during
    ''' the search.
    ''' </summary>
    Public Function FirstPhysicalEthernetAdapterMAC() As String

        'If not found, return string.empty
        SyncLock _Adapters
            Dim oAdapter As NetworkAdapter = _Adapters.FirstPhysicalEthernet

            If oAdapter Is Nothing Then
                Return String.Empty
            Else
                Return oAdapter.macaddress
            End If
        End SyncLock

    End Function

End Class

''' <summary>
''' Query helpers over the adapter list.
''' </summary>
Public Module WMIMonitorClassExtensions

    ''' <summary>
    ''' Filters in list order and takes at most one element, so SingleOrDefault returns the first
    ''' match or Nothing. The count check only shortcuts a Nothing or empty list.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function FirstPhysicalEthernet(lList As List(Of WMIMonitorClass.NetworkAdapter)) As WMIMonitorClass.NetworkAdapter

        If lList Is Nothing OrElse lList.Count = 0 Then
            Return Nothing
        Else
            Return (From x In lList Where x.physicaladapter = True AndAlso x.adaptertype = WMIMonitorClass.eAdapterType.Ethernet Take 1).SingleOrDefault
        End If

    End Function

End Module
