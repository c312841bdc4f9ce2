' Keeps a session open to a local Mitel XML interface on a background thread and turns the
' platform's call events into call records in the first Ethernet monitor adapter's call list.
' MainThread runs a state machine through Connecting, Registering, Monitoring and Closing, then
' back to Connecting, one state per pass with a one-second pause, until Stop sets RequestStop.
' When a session response lists devices, the worker fills the shared AllDevices bag and builds an
' OIGController that reports each call event through MitelDelegateMethod. That method creates,
' fills in, reverses or removes calls keyed "OIG:" plus the acting number. While monitoring,
' status responses read from the socket open RTP listening ports and ask the interface to send
' handset audio to them.
Imports System.IO

Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml
Imports System.Linq
Imports System.Collections.Concurrent
Imports MitelOIGEngine
Imports Aliasing

Public Class MiSRCWorkerClass

    ''' <summary>
    ''' States of the worker's session. Idle and Reserved are never assigned in this class; if
    ''' MachineState held either, the Case Else branch in MainThread would log an error and return
    ''' to Connecting.
    ''' </summary>
    Private Enum ConnectionState
        Connecting
        Registering
        Idle
        Monitoring
        Closing
        Reserved
    End Enum

    'thread used to work through calls
    Private WithEvents oThread As Thread
    ''' <summary>
    ''' Set by Stop and cleared by Start. The worker reads it after each state pass and while
    ''' waiting for enabled handsets, so a stop takes effect only between passes.
    ''' </summary>
    Private RequestStop As Boolean = False
    ''' <summary>
    ''' Replaced each time Registering reads a non-empty device list. Stop and the Closing state set
    ''' its Shutdown flag and wait for its eventHandlerThread to reach Stopped.
    ''' </summary>
    Public oigController As OIGController = Nothing
    Public RegisterDeviceTime As Date = Date.MinValue
    Public HandsetMonitorStart As Date = Date.MinValue

    ''' <summary>
    ''' Only the worker thread changes this, and Start does not reset it. A restarted worker
    ''' therefore resumes from the state the previous thread left. For example, from Monitoring the
    ''' new, unconnected reader fails IsConnected and moves to Closing, then Connecting.
    ''' </summary>
    Private MachineState As ConnectionState = ConnectionState.Connecting

    ''' <summary>
    ''' Shared callback handed to each OIGController. It is rebuilt in Registering just before every
    ''' new controller is constructed.
    ''' </summary>
    Private Shared oigEventHandlers As OIGController.ProcessEvent = New OIGController.ProcessEvent(AddressOf MitelDelegateMethod)
    ''' <summary>
    ''' Shared set of known device numbers. It is replaced with a new bag on each session response,
    ''' extended on a successful set_device_pointer_resp, and passed to the controller.
    ''' MitelDelegateMethod checks it only to log unknown numbers.
    ''' </summary>
    Public Shared AllDevices As ConcurrentBagCompleted(Of String) = New ConcurrentBagCompleted(Of String)

    ''' <summary>
    ''' Calls Stop first, so a running worker and controller are shut down before a new thread
    ''' starts. RequestStop is cleared only afterwards, because Stop leaves it True.
    ''' </summary>
    Public Sub Start()
        Try
            Me.Stop()
            RequestStop = False
            oThread = New Thread(AddressOf MainThread)
            oThread.Name = "Mitel CTI Handler"
            oThread.Start()
            oThread.Priority = ThreadPriority.Normal
        Catch ex As Exception
            ' Start logs the exception and rethrows it to the caller.
            hLog.LogNormal("System Exception in Start. " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' The order matters. Setting the controller's Shutdown flag first also ends the worker's
    ''' Monitoring read loop, whose condition checks that flag. The worker is then signalled and
    ''' waited on. Both waits poll every 10 ms with no timeout, and exceptions raised while checking
    ''' ThreadState are swallowed.
    ''' </summary>
    Public Sub [Stop]()
        Try
            If oigController IsNot Nothing Then
                oigController.Shutdown = True
                Try
                    While oigController.eventHandlerThread IsNot Nothing AndAlso oigController.eventHandlerThread.ThreadState <> System.Threading.ThreadState.Stopped
                        Thread.Sleep(10)
                    End While
                Catch ex As Exception

                End Try
            End If

            ' Nothing was started, so only the controller needed shutting down.
            If oThread Is Nothing Then Exit Sub

            hLog.LogDebug("Waiting for Mitel signalling thread to stop.")
            ' The worker sees this after finishing its current state pass. That can include the
            ' one-second sleep or a 20-second registration read.
            RequestStop = True
            Try

                While oThread.ThreadState <> System.Threading.ThreadState.Stopped
                    Thread.Sleep(10)
                End While
            Catch ex As Exception

            End Try
            ' A controller that the worker built while Stop waited is shut down as well.
            If oigController IsNot Nothing Then oigController.Shutdown = True
            ' Cleared so that a second Stop after the thread has ended returns at the early exit
            ' above.
            oThread = Nothing
        Catch ex As Exception
            hLog.LogNormal("System Exception in Stop. " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Shared callback invoked by the OIGController for each call event; it works only through
    ''' shared state. After logging and filtering, it applies two rule blocks in turn. The first
    ''' completes, possibly swaps, then removes the "OIG:" call. The second creates a call or fills
    ''' in "*" placeholders. Every exception is logged here and never reaches the controller.
    ''' </summary>
    Public Shared Sub MitelDelegateMethod(ByVal anEvent As CallEvent)
        Try
            hLog.LogNormal("CallEvent: {0} {1}")
            If anEvent Is Nothing Then
                hLog.LogNormal("Event was nothing")
                Exit Sub
            End If

            hLog.LogNormal("CallEvent: ")
            If anEvent.RawMessage IsNot Nothing AndAlso anEvent.RawMessage.Length > 0 Then
                hLog.LogNormal(String.Format("CallEvent: {0}", anEvent.RawMessage))
            End If
            If anEvent.UnknownMessage IsNot Nothing AndAlso anEvent.UnknownMessage.Length > 0 Then
                hLog.LogNormal(String.Format("UnknownMessage: {0}", anEvent.UnknownMessage))
                ' An event with unknown content is logged and goes no further.
                Exit Sub
            End If

            ' An event that names neither device cannot be matched to a party and is ignored. A
            ' side that is missing gets an empty device, as the controller gives for an absent one.
            If anEvent.ThisDevice Is Nothing AndAlso anEvent.OtherDevice Is Nothing Then
                ' Exit Sub inside the Try returns at once, so "CallEvent: finished" is not logged
                ' for this or the other early exits.
                Exit Sub
            End If
            If anEvent.ThisDevice Is Nothing Then anEvent.ThisDevice = New DeviceDetail
            If anEvent.OtherDevice Is Nothing Then anEvent.OtherDevice = New DeviceDetail

            Dim oEthMonAdapter As EthernetMonitorAdapter = Nothing
            Dim aCallState As String = anEvent.CallState
            Dim anEventCause As String = anEvent.EventCause
            hLog.LogNormal(String.Format("CallState: {0}", aCallState))
            hLog.LogNormal(String.Format("EventCause: {0}", anEventCause))
            hLog.LogNormal(String.Format("AFN: {0}", anEvent.ActionFromNumber))
            hLog.LogNormal(String.Format("ONU: {0}", anEvent.OtherNumber))
            ' Logging only; processing continues for numbers not in AllDevices.
            If Not AllDevices.Contains(anEvent.ActionFromNumber) Then
                hLog.LogNormal("AFN not a known handset!")
            End If
            If anEvent.InternalError IsNot Nothing Then
                hLog.LogNormal(String.Format("InternalError: {0}", anEvent.InternalError))
            End If
            ' Every event is applied to the first adapter's call list, the same one MainThread
            ' uses.
            oEthMonAdapter = oEthernetMonitor.Adapters(0)
            ' Calls from this source use the ID "OIG:" plus the acting number. For example, acting
            ' number 2001 is looked up as "OIG:2001", the same key created below and in MainThread
            ' and removed in the first block.
            Dim oCall As CallClass = oEthMonAdapter.oPacketProcessor.oCalls.GetCallByID(String.Format("OIG:{0}", anEvent.ActionFromNumber))
            ' Looks for the acting number as a party on any call. It is used only to avoid
            ' creating a second call for a number already in one.
            Dim callParty As CallPartyClass = oEthMonAdapter.oPacketProcessor.oCalls.FindCallPartyByPhoneNumber(anEvent.ActionFromNumber)
            hLog.LogNormal(String.Format("This Device: ({0}): {1}", anEvent.ThisDevice.Number, anEvent.ThisDevice.Name))
            hLog.LogNormal(String.Format("Other Device: ({0}): {1}", anEvent.OtherDevice.Number, anEvent.OtherDevice.Name))
            'remove handset from call once call takes to interconnect.
            If aCallState = OIGState.dial_alerting.ToString OrElse aCallState = OIGState.interconnect.ToString OrElse aCallState = OIGState.connect.ToString OrElse anEventCause = OIGCause.interconnected.ToString Then
                ' A "*" acting number is never used to change or remove a call.
                If oCall IsNot Nothing And Not anEvent.ActionFromNumber = "*" Then
                    ' The destination that still holds the acting number with a "*" name takes the
                    ' other device's number and name instead.
                    If oCall.Destination.Phonenumber = anEvent.ActionFromNumber AndAlso
                        oCall.Destination.Name = "*" Then
                        oCall.Destination.Phonenumber = anEvent.OtherDevice.Number
                        oCall.Destination.Name = anEvent.OtherDevice.Name
                    End If
                    ' Only "*" placeholders are overwritten, and only with a real number, so known
                    ' parties are kept.
                    If oCall.Caller.Phonenumber = "*" AndAlso Not anEvent.ThisDevice.Number = "*" Then
                        oCall.Caller.Phonenumber = anEvent.ThisDevice.Number
                        oCall.Caller.Name = anEvent.ThisDevice.Name
                    End If
                    If oCall.Destination.Phonenumber = "*" AndAlso Not anEvent.OtherDevice.Number = "*" Then
                        oCall.Destination.Phonenumber = anEvent.OtherDevice.Number
                        oCall.Destination.Name = anEvent.OtherDevice.Name
                    End If
                    ' After the fills, a destination equal to the acting number means the roles
                    ' are the wrong way round. ReverseCallerAndDestinationParties is called, then
                    ' the two parties' names and numbers are exchanged through temporaries.
                    If oCall.Destination.Phonenumber = anEvent.ActionFromNumber Then
                        hLog.LogNormal("Call: " & oCall.CallID & " Reversing.")
                        oCall.ReverseCallerAndDestinationParties()
                        Dim tmp As String = oCall.Caller.Name
                        Dim tmp2 As String = oCall.Caller.Phonenumber
                        oCall.Caller.Name = oCall.Destination.Name
                        oCall.Caller.Phonenumber = oCall.Destination.Phonenumber
                        oCall.Destination.Name = tmp
                        oCall.Destination.Phonenumber = tmp2
                    End If
                    hLog.LogNormal(String.Format("AFN {0} Removing from call ", anEvent.ActionFromNumber))
                    ' Removal happens whether or not any of the fills above applied.
                    oEthMonAdapter.oPacketProcessor.oCalls.RemoveByCallID("OIG:" & anEvent.ActionFromNumber)
                End If
            End If

            'if a device hangs up, and has ended a call (or rejected a call) go to idle, remove from all calls
            If aCallState = OIGState.idle.ToString OrElse anEventCause = OIGCause.deassigned_station.ToString OrElse
            (aCallState = OIGState.idle.ToString AndAlso anEventCause = OIGCause.dialing.ToString) OrElse
            (aCallState = OIGState.idle.ToString AndAlso anEventCause = OIGCause.ringing.ToString) OrElse
            (aCallState = OIGState.connected.ToString AndAlso anEventCause = OIGCause.disconnected.ToString) OrElse
            (aCallState = OIGState.connected.ToString AndAlso anEventCause = OIGCause.abandoned.ToString) OrElse
            (aCallState = OIGState.dial_alerting.ToString AndAlso anEventCause = OIGCause.misdial.ToString) OrElse
            (aCallState = OIGState.incoming.ToString AndAlso anEventCause = OIGCause.outgoing.ToString) OrElse
            (aCallState = OIGState.incoming.ToString AndAlso anEventCause = OIGCause.incoming.ToString) Then
                ' A call is created only when there is no "OIG:" call and the number is not a
                ' party on any other call.
                If oCall Is Nothing Then
                    If callParty Is Nothing Then 'not found on any call
                        'make a new call so that we can then set the caller phonenumber and name
                        oCall = New CallClass

                        oCall.CallID = String.Format("OIG:{0}", anEvent.ActionFromNumber)
                        oCall.ConnectedDateTimeUTC = DateTime.UtcNow
                        oCall.StartDateTimeUTC = DateTime.UtcNow

                        ' The direction follows the event. For ThisDevice 2001 and OtherDevice
                        ' 3001 with state incoming, the caller is 3001 and the destination 2001.
                        ' For any other matching event, the caller is 2001 and the destination
                        ' 3001.
                        If aCallState = OIGState.incoming.ToString OrElse anEventCause = OIGCause.incoming.ToString Then
                            hLog.LogNormal(String.Format("OC: Destination: {0} Caller: {1}", anEvent.OtherDevice.Number, anEvent.ThisDevice.Number))
                            oCall.Destination.Phonenumber = anEvent.ThisDevice.Number
                            oCall.Destination.Name = anEvent.ThisDevice.Name
                            oCall.Caller.Phonenumber = anEvent.OtherDevice.Number
                            oCall.Caller.Name = anEvent.OtherDevice.Name
                        Else
                            hLog.LogNormal(String.Format("OC: Destination: {0} Caller: {1}", anEvent.ThisDevice.Number, anEvent.OtherDevice.Number))
                            oCall.Caller.Phonenumber = anEvent.ThisDevice.Number
                            oCall.Caller.Name = anEvent.ThisDevice.Name
                            oCall.Destination.Phonenumber = anEvent.OtherDevice.Number
                            oCall.Destination.Name = anEvent.OtherDevice.Name
                        End If

                        ' Fixed defaults for calls made from events: SIP signalling, RFC 2833
                        ' flagged on, empty diversion fields and MAC address, and both parties'
                        ' activity times set to now.
                        oCall.UsingRFC2833 = True
                        oCall.Destination.MACAddress = String.Empty
                        oCall.DiversionName = String.Empty
                        oCall.DiversionPhonenumber = String.Empty
                        oCall.DiversionReason = String.Empty
                        oCall.Caller.LastActivityUTC = DateTime.UtcNow
                        oCall.Destination.LastActivityUTC = DateTime.UtcNow
                        oCall.SignallingProtocol = CallClass.eSignallingProtocol.SIP
                        oCall.TelephonyPlatform = "Mitel Intercept"

                        ' oEthMonAdapter was assigned above, so this is False only if the adapter
                        ' list returns Nothing at index 0.
                        If oEthMonAdapter IsNot Nothing Then
                            oEthMonAdapter.oPacketProcessor.oCalls.Add(oCall)
                            hLog.LogNormal("Call: " & oCall.CallID & " New call started.")
                        End If
                    End If
                Else
                    ' For an existing call, only the same placeholder fills as the first block are
                    ' applied; the call stays in the list.
                    If oCall.Destination.Phonenumber = anEvent.ActionFromNumber AndAlso
                    oCall.Destination.Name = "*" Then
                        oCall.Destination.Phonenumber = anEvent.OtherDevice.Number
                        oCall.Destination.Name = anEvent.OtherDevice.Name
                    End If
                    If oCall.Caller.Phonenumber = "*" AndAlso Not anEvent.ThisDevice.Number = "*" Then
                        oCall.Caller.Phonenumber = anEvent.ThisDevice.Number
                        oCall.Caller.Name = anEvent.ThisDevice.Name
                    End If
                    If oCall.Destination.Phonenumber = "*" AndAlso Not anEvent.OtherDevice.Number = "*" Then
                        oCall.Destination.Phonenumber = anEvent.OtherDevice.Number
                        oCall.Destination.Name = anEvent.OtherDevice.Name
                    End If
                End If
            End If

        Catch ex As Exception
            ' Failures are logged with any inner message and not rethrown.
            hLog.LogNormal("CallEvent: Except")
            hLog.LogNormal(ex.Message)
            If ex.InnerException IsNot Nothing Then hLog.LogNormal(ex.InnerException.Message)
        End Try

        hLog.LogNormal("CallEvent: finished")
    End Sub
    ''' <summary>
    ''' Body of the worker thread. One reader is kept for the thread's life and reconnected after
    ''' each Closing. The loop ends only when RequestStop is seen.
    ''' </summary>
    Private Sub MainThread()
        Try
            Dim xmlsr As XMLSocketReader = New XMLSocketReader()
            ' The adapter is read once and used for every call this thread creates.
            Dim oEthMonAdapter As EthernetMonitorAdapter = oEthernetMonitor.Adapters(0)


            ' Each pass handles one state, checks RequestStop, then sleeps one second.
            While 1 = 1
                Try

                    Select Case MachineState
                        Case ConnectionState.Connecting
                            Try
                                ' Connects to the interface on the local machine. On failure, the
                                ' state stays Connecting and the next attempt follows the
                                ' one-second sleep.
                                xmlsr.Connect("127.0.0.1", 6810)
                            Catch ex As Exception
                                hLog.LogNormal("Cant connect to the Mitel interface: " & ex.Message & ", will try again in a few seconds.")
                                Exit Select
                            End Try
                            hLog.LogNormal("connected to Mitel Interface.")
                            MachineState = ConnectionState.Registering
                        Case ConnectionState.Registering
                            Dim xmlrequest As String = String.Empty
                            ' Builds the session_req element that opens the protocol 2.0 session.
                            xmlrequest = xmlrequest & "<session_req "
                            xmlrequest = xmlrequest & "protocol=""2.0"" "
                            xmlrequest = xmlrequest & "client_name=""DaldaRo"" "
                            xmlrequest = xmlrequest & "client_version=""1.0"" "
                            xmlrequest = xmlrequest & "language=""1"" "
                            xmlrequest = xmlrequest & "/>"
                            xmlsr.Send(xmlrequest)
                            ' Waits up to 20 seconds for the reply; no reply sends the worker to
                            ' Closing and then to a fresh connection.
                            Dim xmldoc As XmlDocument = xmlsr.ReadNextXML(TimeSpan.FromSeconds(20))
                            If xmldoc Is Nothing Then
                                hLog.LogNormal("Didn't get initial response from Mitel Interface.")
                                MachineState = ConnectionState.Closing
                                Exit Select
                            End If
                            Dim stName As String
                            ' The root element's name decides whether registration goes on.
                            stName = xmldoc.DocumentElement.Name
                            Select Case stName
                                Case "session_resp"
                                    Try
                                        hLog.LogNormal("Received session_resp from Mitel Interface.")
                                        ' Finds DeviceNumber elements at any depth of the
                                        ' response.
                                        Dim xmlNodes As XmlNodeList = xmldoc.GetElementsByTagName("DeviceNumber")
                                        hLog.LogNormal(String.Format("Status: Found {0} DeviceNumber nodes", xmlNodes.Count))

                                        'wait to get some handsets
                                        While gEnabledHandset.Count = 0 AndAlso Not RequestStop
                                            hLog.LogNormal("Waiting for handsets to be enabled.")
                                            Thread.Sleep(5000)
                                        End While
                                        ' Exit Select leaves the inner Select with the state still
                                        ' Registering. The RequestStop check after the pass then
                                        ' ends the loop.
                                        If RequestStop Then Exit Select

                                        ' A new bag replaces the old one, so a previous controller
                                        ' keeps the bag it was given.
                                        AllDevices = New ConcurrentBagCompleted(Of String)
                                        ' With no DeviceNumber elements, no controller is built.
                                        ' oigController keeps its previous value, Nothing on the
                                        ' first session, and that value decides the next state
                                        ' below.
                                        If xmlNodes.Count > 0 Then
                                            For index = 0 To xmlNodes.Count - 1
                                                Dim DeviceNumber = xmlNodes.Item(index).InnerText
                                                AllDevices.Add(DeviceNumber)
                                            Next

                                            Try
                                                ' Per-device status is only logged. If a Device
                                                ' element lacks one of the three children, the
                                                ' resulting exception is caught and logged at debug
                                                ' level, and registration continues.
                                                Dim deviceNodes As XmlNodeList = xmldoc.SelectNodes("session_resp/CTI_Sync_Procedure_Status/Device")

                                                For Each deviceNode As XmlNode In deviceNodes
                                                    ' Retrieve the text of the DeviceNumber, MonitorStatus, and MonitorFilter child nodes
                                                    Dim deviceNumber As String = deviceNode.SelectSingleNode("DeviceNumber").InnerText
                                                    Dim monitorStatus As String = deviceNode.SelectSingleNode("MonitorStatus").InnerText
                                                    Dim monitorFilter As String = deviceNode.SelectSingleNode("MonitorFilter").InnerText

                                                    ' Process or log the data as needed
                                                    hLog.LogDebug($"DeviceNumber: {deviceNumber}, MonitorFilter: {monitorFilter}, MonitorStatus: {monitorStatus}")
                                                Next
                                            Catch
                                                hLog.LogDebug("Quentin is angry....I dont have time for this!")
                                            End Try

                                            oigEventHandlers = New OIGController.ProcessEvent(AddressOf MitelDelegateMethod)
                                            ' The controller receives the fresh device bag, the
                                            ' connection settings and the session ID saved from an
                                            ' earlier run.
                                            oigController = New OIGController(oigEventHandlers, SettingsAccess.Settings.ICPAddress, SettingsAccess.Settings.OIGAddress, SettingsAccess.Settings.EventHandlerUrl, AllDevices, SettingsAccess.Settings.ApplicationName, SettingsAccess.Settings.ApplicationPassword, SettingsAccess.Settings.CompanyName, SettingsAccess.Settings.LocalPassword, SettingsAccess.Settings.Version, SettingsAccess.Settings.OldMitelSessionId, SettingsAccess.Settings.IsAdvancedHandler)
                                            ' A nonzero sessionIdent is stored as
                                            ' OldMitelSessionId and saved, so the next controller
                                            ' construction is given it.
                                            If oigController IsNot Nothing AndAlso oigController.sessionIdent <> 0 Then
                                                SettingsAccess.Settings.OldMitelSessionId = oigController.sessionIdent.ToString
                                                SettingsAccess.Settings.Save()
                                            End If
                                        End If

                                        ' A missing controller or a zero session ID closes the
                                        ' socket and starts over from Connecting; a valid one
                                        ' moves to Monitoring.
                                        If oigController Is Nothing OrElse oigController.sessionIdent = 0 Then
                                            hLog.LogNormal("Adding new devices.")
                                            MachineState = ConnectionState.Closing
                                        Else
                                            MachineState = ConnectionState.Monitoring
                                        End If
                                    Catch ex As Exception
                                        hLog.LogException("Exception in processing intial responses.", ex, False)
                                        MachineState = ConnectionState.Closing
                                    End Try
                                ' Any other root element also sends the worker through Closing to
                                ' a fresh connection.
                                Case Else
                                    hLog.LogNormal("Did not get session response with DeviceNumbers.")
                                    MachineState = ConnectionState.Closing
                            End Select
                        Case ConnectionState.Monitoring
                            ' A dropped socket is handled through Closing before any read is
                            ' tried.
                            If Not xmlsr.IsConnected Then
                                hLog.LogNormal("Found mitel xml socket no longer connected.")
                                MachineState = ConnectionState.Closing
                                Exit Select
                            End If

                            ' Documents are drained while each read returns one within three
                            ' seconds and the controller is running. A read that times out ends
                            ' the pass, so an idle session still reaches the RequestStop check
                            ' every few seconds.
                            Dim xmlresp As XmlDocument = xmlsr.ReadNextXML(TimeSpan.FromSeconds(3))
                            While xmlresp IsNot Nothing AndAlso oigController IsNot Nothing AndAlso oigController.Shutdown = False

                                ' Documents without a root element are skipped, but the loop still
                                ' reads the next one.
                                If xmlresp.DocumentElement IsNot Nothing Then
                                Select Case xmlresp.DocumentElement.Name

                                    Case "set_device_pointer_resp"
                                        Try


                                            ' "Success" adds the device number to AllDevices and
                                            ' starts monitoring it through the controller;
                                            ' "Revert" stops monitoring it. A missing node throws
                                            ' and is caught below with a debug line.
                                            Dim callType As String = xmlresp.SelectSingleNode("set_device_pointer_resp/CTI_Sync_Procedure_Status").InnerText
                                            hLog.LogDebug("Type: " & callType)
                                            Dim monitorFilter As String = xmlresp.SelectSingleNode("set_device_pointer_resp/DeviceNumber").InnerText
                                            hLog.LogDebug("Monitor Filter: " & monitorFilter)
                                            If monitorFilter IsNot Nothing AndAlso callType = "Success" Then
                                                hLog.LogDebug($"{monitorFilter} <-- New set_device_pointer_resp addition.")

                                                ' Keeps AllDevices free of repeats when the same
                                                ' device is confirmed again.
                                                If Not AllDevices.Contains(monitorFilter) Then
                                                    AllDevices.Add(monitorFilter)
                                                End If
                                                oigController.monitorPhone(oigController.getPhoneObjId(monitorFilter))
                                            End If

                                            If monitorFilter IsNot Nothing AndAlso callType = "Revert" Then
                                                hLog.LogDebug($"{monitorFilter} <-- Stopping set_device_pointer_resp removal.")
                                                oigController.stopMonitorPhone(oigController.getPhoneObjId(monitorFilter))
                                            End If
                                        Catch ex As Exception
                                            hLog.LogDebug("set_device_pointer_resp Exception")


                                        End Try
                                    Case "unsolicited_status_resp"
                                        ' CurrentState and DeviceNumber must both be present; the
                                        ' ECN values may be absent and then stay Nothing.
                                        If xmlresp.SelectSingleNode("unsolicited_status_resp/CurrentState") IsNot Nothing AndAlso xmlresp.SelectSingleNode("unsolicited_status_resp/DeviceNumber") IsNot Nothing Then
                                            Dim CurrentState As String = xmlresp.SelectSingleNode("unsolicited_status_resp/CurrentState")?.InnerText
                                            Dim DeviceNumber As String = xmlresp.SelectSingleNode("unsolicited_status_resp/DeviceNumber")?.InnerText
                                            Dim ConnectionECN As String = xmlresp.SelectSingleNode("unsolicited_status_resp/ConnectionECN")?.InnerText
                                            Dim TargetDeviceECN As String = xmlresp.SelectSingleNode("unsolicited_status_resp/TargetDeviceECN")?.InnerText
                                            ' A local RTP port is taken for each status message
                                            ' that has both required fields, before the handset
                                            ' check.
                                            Dim newRTPPort As Integer = SIPModule.NextAvailableLocalRTPPort
                                            hLog.LogNormal("unsolicited_status_resp")

                                            ' Check if this device is a handset
                                            If gEnabledHandset.Contains(DeviceNumber) Then
                                                hLog.LogNormal("This " & DeviceNumber & " is a handset.")

                                                ' Uses the same "OIG:" key as MitelDelegateMethod,
                                                ' so both paths share one call per handset.
                                                Dim oCall As CallClass = oEthMonAdapter.oPacketProcessor.oCalls.GetCallByID(String.Format("OIG:{0}", DeviceNumber))
                                                Dim callParty As CallPartyClass = oEthMonAdapter.oPacketProcessor.oCalls.FindCallPartyByPhoneNumber(DeviceNumber)
                                                If oCall Is Nothing Then
                                                    hLog.LogNormal("This " & DeviceNumber & " needs a call ID")
                                                    ' When the handset is already a party on another
                                                    ' call, no call, port or audio request is made.
                                                    If callParty IsNot Nothing Then
                                                        'this number is already a party in a call.  sadly its not the right one.....
                                                    Else
                                                        hLog.LogNormal("This " & DeviceNumber & " needs a call party")
                                                        hLog.LogNormal(String.Format("US: New call for {0}", DeviceNumber))
                                                        ' A call built from status has only the destination
                                                        ' number set; its platform label differs from calls
                                                        ' made by the callback.
                                                        oCall = New CallClass()

                                                        oCall.CallID = String.Format("OIG:{0}", DeviceNumber)
                                                        oCall.ConnectedDateTimeUTC = DateTime.UtcNow
                                                        oCall.StartDateTimeUTC = DateTime.UtcNow
                                                        oCall.Destination.Phonenumber = DeviceNumber
                                                        oCall.UsingRFC2833 = True
                                                        oCall.Destination.MACAddress = String.Empty
                                                        oCall.DiversionName = String.Empty
                                                        oCall.DiversionPhonenumber = String.Empty
                                                        oCall.DiversionReason = String.Empty
                                                        oCall.Caller.LastActivityUTC = DateTime.UtcNow
                                                        oCall.Destination.LastActivityUTC = DateTime.UtcNow
                                                        oCall.SignallingProtocol = CallClass.eSignallingProtocol.SIP
                                                        oCall.TelephonyPlatform = "Mitel"

                                                        hLog.LogNormal(String.Format("US: Call State: {0}, New RTP Endpoint: {1}:{2}", CurrentState, oMachineMonitor.LocalMachineIPAddress, newRTPPort))
                                                        ' The state decides which party receives the local
                                                        ' audio endpoint. "connected" gives it to the
                                                        ' destination; any other value gives it to the
                                                        ' caller.
                                                        If CurrentState = "connected" Then
                                                            oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, newRTPPort)
                                                            Try
                                                                ' A failure to listen is ignored, and the audio
                                                                ' request below is still sent.
                                                                oCall.Destination.UDPPortListen(newRTPPort)
                                                            Catch ex As Exception
                                                            End Try
                                                        Else
                                                            oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, newRTPPort)
                                                            Try
                                                                oCall.Caller.UDPPortListen(newRTPPort)
                                                            Catch ex As Exception
                                                            End Try
                                                        End If

                                                        hLog.LogNormal("Calls: Call with " & TargetDeviceECN & " is added to call. New Port " & newRTPPort.ToString)

                                                        ' Asks the interface to send TargetDeviceECN's audio
                                                        ' to this machine's address and the new port. A
                                                        ' Nothing ECN concatenates as an empty string.
                                                        Dim xmlrequest As String = String.Empty
                                                        xmlrequest = xmlrequest & "<start_handset_audio_req "
                                                        xmlrequest = xmlrequest & "event_handler=""MTS"" "
                                                        xmlrequest = xmlrequest & "DeviceNumber=""" & TargetDeviceECN & """ "
                                                        xmlrequest = xmlrequest & "IPAddr=""" & oMachineMonitor.LocalMachineIPAddress & """ Port=""" & newRTPPort.ToString & """ "
                                                        xmlrequest = xmlrequest & "/>"
                                                        xmlsr.Send(xmlrequest)

                                                        If oEthMonAdapter IsNot Nothing Then
                                                            ' The call is added to the list only after the audio
                                                            ' request has been sent.
                                                            oEthMonAdapter.oPacketProcessor.oCalls.Add(oCall)
                                                            hLog.LogNormal("Calls: " & oCall.CallID & " New call started.")
                                                        End If

                                                    End If
                                                Else
                                                    ' An existing call gets another endpoint and another
                                                    ' audio request on each status message, with the
                                                    ' same state rule as a new call.
                                                    If CurrentState = "connected" Then
                                                        oCall.Destination.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, newRTPPort)
                                                        Try
                                                            oCall.Destination.UDPPortListen(newRTPPort)
                                                        Catch ex As Exception
                                                        End Try
                                                    Else
                                                        oCall.Caller.RXAudioAddressAdd(oMachineMonitor.LocalMachineIPAddress, newRTPPort)
                                                        Try
                                                            oCall.Caller.UDPPortListen(newRTPPort)
                                                        Catch ex As Exception
                                                        End Try
                                                    End If

                                                    hLog.LogNormal("Calls: State changed, call with " & TargetDeviceECN & " is added to call. New Port " & newRTPPort.ToString)


                                                    Dim xmlrequest As String = String.Empty
                                                    xmlrequest = xmlrequest & "<start_handset_audio_req "
                                                    xmlrequest = xmlrequest & "event_handler=""MTS"" "
                                                    xmlrequest = xmlrequest & "DeviceNumber=""" & TargetDeviceECN & """ "
                                                    xmlrequest = xmlrequest & "IPAddr=""" & oMachineMonitor.LocalMachineIPAddress & """ Port=""" & newRTPPort.ToString & """ "
                                                    xmlrequest = xmlrequest & "/>"
                                                    xmlsr.Send(xmlrequest)


                                                End If


                                            End If
                                        End If
                                    Case "process_request_resp"

                                        ' Status 0 is logged as success; other values are logged
                                        ' with their text from inboundAppRegistrationFailures. A
                                        ' non-numeric value makes CInt throw, and the pass's Catch
                                        ' then moves to Closing.
                                        If xmlresp.SelectSingleNode("process_request_resp/RegistrationStatus") IsNot Nothing Then
                                            Dim RegistrationStatus As String = xmlresp.SelectSingleNode("process_request_resp/RegistrationStatus").InnerText
                                            Dim RegStatusInteger As Integer = CInt(RegistrationStatus)
                                            If RegStatusInteger = 0 Then
                                                hLog.LogNormal("RegistrationStatus Device registered successfully")
                                            Else
                                                hLog.LogNormal("RegistrationStatus Device registered not successfully" & String.Concat(inboundAppRegistrationFailures(CInt(RegistrationStatus)), vbNewLine))

                                            End If
                                        End If
                                    Case "app_mgt_resp"
                                        ' The mapped text is logged for every value, including
                                        ' "Success" for 0.
                                        If xmlresp.SelectSingleNode("app_mgt_resp/RegistrationStatus") IsNot Nothing Then
                                            Dim RegistrationStatus As String = xmlresp.SelectSingleNode("app_mgt_resp/RegistrationStatus").InnerText
                                            hLog.LogNormal("RegistrationStatus " & String.Concat(inboundAppRegistrationFailures(CInt(RegistrationStatus)), vbNewLine))
                                        End If

                                End Select
                                End If
                                ' Reads the next document, or Nothing after three quiet seconds,
                                ' which ends the drain.
                                xmlresp = xmlsr.ReadNextXML(TimeSpan.FromSeconds(3))
                            End While
                            ' A controller shut down by Stop or by itself moves the worker to
                            ' Closing.
                            If oigController.Shutdown Then
                                hLog.LogNormal("Found Mitel OIG Controller is shutdown.")
                                MachineState = ConnectionState.Closing
                            End If
                        ' Closes the socket, then shuts the controller down and waits, polling
                        ' every 10 ms, for its event thread to stop before reconnecting.
                        Case ConnectionState.Closing
                            hLog.LogNormal("Machine State SessionStop.")
                            xmlsr.Close()
                            If oigController IsNot Nothing Then
                                oigController.Shutdown = True
                                Try

                                    While oigController.eventHandlerThread IsNot Nothing AndAlso oigController.eventHandlerThread.ThreadState <> System.Threading.ThreadState.Stopped
                                        hLog.LogNormal("Waiting for Mitel OIG Server to shutdown.")
                                        Thread.Sleep(10)
                                    End While
                                Catch ex As Exception
                                    hLog.LogNormal("Waiting for Mitel OIG Server to shutdown." & ex.Message)
                                End Try
                            End If
                            MachineState = ConnectionState.Connecting

                        ' Catches the states with no case of their own, such as Idle and Reserved.
                        Case Else
                            hLog.LogNormal("Machine State Error.  No state set.")
                            MachineState = ConnectionState.Connecting
                    End Select

                    ' Checked only after a pass that did not throw.
                    If RequestStop = True Then
                        hLog.LogNormal("Thread stopped for Mitel CTI Worker.")
                        Exit While
                    End If
                    ' Also sets the pace of reconnect attempts after a failed Connect.
                    Thread.Sleep(1000)
                Catch ex As Exception
                    ' Any exception from a pass forces Closing. Both the RequestStop check and the
                    ' sleep are skipped, so Closing runs on the very next pass.
                    MachineState = ConnectionState.Closing
                    hLog.LogNormal("System Exception in Main Thread. " & ex.Message & vbCrLf & ex.StackTrace)
                    If ex.InnerException IsNot Nothing Then hLog.LogNormal("System Exception in Main Thread. " & ex.InnerException.Message)

                End Try
            End While

        Catch ex As Exception
            ' Reached only when setup before the loop throws, such as creating the reader or
            ' reading the adapter. The thread then ends and is not restarted here.
            hLog.LogNormal("System Exception in Mitel Thread. " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
        End Try

    End Sub

    ''' <summary>
    ''' Turns a registration status code into text; any code not listed gives "Unknown Failure
    ''' Code". For example, a RegistrationStatus of "-3" becomes -3 through CInt and maps to the
    ''' simultaneous-session limit message. Exceptions are logged and rethrown.
    ''' </summary>
    Private Function inboundAppRegistrationFailures(ByVal i As Integer) As String
        Try
            Select Case i
                Case 0
                    Return "Success"
                Case 1
                    Return "Save Failed"
                Case 2
                    Return "Connector Registration Successful but Save of XML file during Registration failed"
                Case -1
                    Return "Fatal Error has occurred"
                Case -2
                    Return "Socket in connection has been Dropped/Disconnected"
                Case -3
                    Return "Connector Limit on Simultaneous Sessions has been reached"
                Case -4
                    Return "Expected IP address does not match Actual"
                Case -5
                    Return "During the Manual Registration the Connector's Local Password is incorrect"
                Case -6
                    Return "During the Automatic Registration the Application Password is unavailable or incorrect"
                Case -7
                    Return "Minimum Number of simultaneous sessions not configured for the specified ICP"
                Case -8
                    Return "Specified Session is not available"
                Case -9
                    Return "Specified Application not authorized to connect to specified ICP"
                Case Else
                    Return "Unknown Failure Code"
            End Select
        Catch ex As Exception
            hLog.LogNormal("System Exception in MiRWorkerClass.inboundAppRegistrationFailures. " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
            Throw
        End Try

    End Function
End Class
