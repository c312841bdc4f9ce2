' Wraps a native telephony library through platform invoke: shared fields hold the handle written
' when the PBX is opened and one monitor handle per handset, and the instance methods pass those
' handles into the cdecl exports. The order the code supports is: construct, which sizes the
' monitor array and zeroes the PBX handle; initialise with a log path; open by IP address; start
' one monitor per handset index; register a callback for each monitor; then activate callbacks.
' Events then arrive through the delegate as an opaque pointer. The getters query that pointer for
' state, type, cause and the NUL-terminated number and name of both parties, and the enums put
' names on the integer codes returned.
Imports System.Runtime.InteropServices
Imports System.Text
Public Class MitaiDllWrapper

    ''' <summary>
    ''' Written ByRef by _OpenPBX and read by the monitor, callback and activation wrappers. Being
    ''' Shared, it is one value for the whole process, and each call to New sets it back to zero.
    ''' </summary>
    Public Shared hPbxObject As IntPtr
    ''' <summary>
    ''' One slot per handset index, sized by New. _SXMonitor writes slot index in place, because VB
    ''' passes an array element ByRef as the element's own storage, and _SetCallback reads that same
    ''' slot back. An index outside 0 to nHandset - 1 throws IndexOutOfRangeException before any
    ''' native call is made.
    ''' </summary>
    Public Shared hMonitorObject() As IntPtr 'monitor for each handset

#Region "Methods Prototype"

    'Declare a delegate type for the callback
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
    Public Delegate Sub MitelCallback(pEvent As IntPtr, lpData As IntPtr)

    ''' <summary>
    ''' Each import names its export exactly through EntryPoint and uses Cdecl, the same convention
    ''' as the delegate. With no CharSet given, String arguments are marshalled as ANSI, the
    ''' DllImport default.
    ''' </summary>
    <DllImport("MiTAIDLL.dll", EntryPoint:="_SXInit", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SXInit(logPath As String) As Integer
    End Function

    ''' <summary>
    ''' pbxPointer is ByRef, so the native side writes the new handle straight into the caller's
    ''' variable; _OpenPBX points it at hPbxObject.
    ''' </summary>
    <DllImport("MiTAIDLL.dll", EntryPoint:="_SXOpenPBX", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SXOpenPBX(ByRef pbxPointer As IntPtr, ByVal ipAddress As String) As Integer
    End Function

    ''' <summary>
    ''' Uses the same out-parameter pattern as _SXOpenPBX, here writing a monitor handle for one
    ''' device number on an already opened PBX handle.
    ''' </summary>
    <DllImport("MiTAIDLL.dll", EntryPoint:="_SXMonitor", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SXMonitor(ByRef hMonitorPointer As IntPtr, ByVal pbxPointer As IntPtr, deviceNo As String) As Integer
    End Function

    ''' <summary>
    ''' Registers the delegate for one monitor handle; the runtime marshals the delegate to a native
    ''' function pointer with the Cdecl convention declared on it.
    ''' </summary>
    <DllImport("MiTAIDLL.dll", EntryPoint:="_SXSetCallback", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SXSetCallback(pbxPointer As IntPtr, hMonitorPointer As IntPtr, mitelCallback As MitelCallback) As Integer
    End Function

    ''' <summary>
    ''' Takes only the PBX handle, so it covers whatever callbacks were registered against that
    ''' handle.
    ''' </summary>
    <DllImport("MiTAIDLL.dll", EntryPoint:="_SXActivateCallbacks", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SXActivateCallbacks(pbxPointer As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' The event getters take pEvent exactly as it arrives in the callback and return raw codes;
    ''' the instance wrappers below convert those codes to the enums.
    ''' </summary>
    <DllImport("MiTAIDLL.dll", EntryPoint:="_SX_EventState", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SX_EventState(pEvent As IntPtr) As Integer
    End Function

    <DllImport("MiTAIDLL.dll", EntryPoint:="_SX_EventType", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SX_EventType(pEvent As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Unlike the state and type getters, this returns a 16-bit unsigned value, so a cause code
    ''' cannot exceed 65535.
    ''' </summary>
    <DllImport("MiTAIDLL.dll", EntryPoint:="_SX_EventCause", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SX_EventCause(pEvent As IntPtr) As UShort
    End Function

    ''' <summary>
    ''' These four return a pointer to a byte buffer rather than a managed string, which is why the
    ''' wrappers below read the bytes one at a time.
    ''' </summary>
    <DllImport("MiTAIDLL.dll", EntryPoint:="_SX_GetDeviceNumber", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SX_GetDeviceNumber(pEvent As IntPtr) As IntPtr
    End Function

    <DllImport("MiTAIDLL.dll", EntryPoint:="_SX_GetDeviceName", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SX_GetDeviceName(pEvent As IntPtr) As IntPtr
    End Function

    <DllImport("MiTAIDLL.dll", EntryPoint:="_SX_GetOtherDeviceNumber", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SX_GetOtherDeviceNumber(pEvent As IntPtr) As IntPtr
    End Function

    <DllImport("MiTAIDLL.dll", EntryPoint:="_SX_GetOtherDeviceName", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function _SX_GetOtherDeviceName(pEvent As IntPtr) As IntPtr
    End Function

#End Region

    ''' <summary>
    ''' Passes the native status code through unchanged. None of these wrappers inspects it, so the
    ''' caller decides what counts as failure.
    ''' </summary>
    Public Function _InitialisePBX(logPath As String) As Integer
        Return _SXInit(logPath)
    End Function

    Public Function _OpenPBX(ByVal ipAddress As String) As Integer
        ' Passing the shared field ByRef lets the native call overwrite hPbxObject, and every
        ' later monitor, callback or activation call uses whatever handle it leaves there.
        Return _SXOpenPBX(hPbxObject, ipAddress)
    End Function

    ''' <summary>
    ''' This overload takes (Integer, String). The call inside binds to the shared import because
    ''' its arguments are (IntPtr, IntPtr, String), so it does not call itself. hPbxObject must
    ''' already hold the handle from _OpenPBX, or zero is passed.
    ''' </summary>
    Public Function _SXMonitor(index As Integer, ByVal deviceNo As String) As Integer
        Return _SXMonitor(hMonitorObject(index), hPbxObject, deviceNo)
    End Function

    Public Function _SetCallback(index As Integer, ByVal aCallback As MitelCallback) As Integer
        ' Reads the slot that _SXMonitor filled for the same index, so that call has to come first
        ' for this index; until then the slot still holds IntPtr.Zero from construction.
        Return _SXSetCallback(hPbxObject, hMonitorObject(index), aCallback)
    End Function

    Public Function _ActivateCallbacks() As Integer
        ' Called after callbacks are set, so it sees every monitor registered against hPbxObject
        ' by then.
        Return _SXActivateCallbacks(hPbxObject)
    End Function

    Public Function _GetState(pEvent As IntPtr) As StateEnum
        ' The Integer result converts implicitly to StateEnum. A code with no named member, such
        ' as 3, still comes through, holding just its number.
        Return _SX_EventState(pEvent)
    End Function

    Public Function _GetEventType(pEvent As IntPtr) As EventType
        ' Converted the same way as _GetState; an event code with no member, for example 3037,
        ' passes through as an unnamed EventType value.
        Return _SX_EventType(pEvent)
    End Function

    Public Function _GetEventCause(pEvent As IntPtr) As CauseEnum
        ' The UShort widens into the Integer-based enum. For example, a raw 0x1C5 comes back as
        ' ACDRemoteCallDequeued.
        Return _SX_EventCause(pEvent)
    End Function

    ''' <summary>
    ''' Needs the pointer from the library to be non-zero and to have readable bytes up to the
    ''' first NUL, because up to 30 are read and reading stops at that terminator.
    ''' </summary>
    Public Function _GetDeviceNumber(pEvent As IntPtr) As String
        Dim ptr As IntPtr = _SX_GetDeviceNumber(pEvent)
        Dim resultString As New StringBuilder()

        For i As Integer = 0 To 29 ''max length of a buffer (phone number) is 30 BCDs (Binary-Coded Decimals)
            ' ReadByte(ptr, i) reads the byte at offset i from ptr, so each pass of the loop moves
            ' one byte further into the native buffer.
            Dim b As Byte = Marshal.ReadByte(ptr, i)
            If b = 0 Then Exit For
            ' ChrW maps each byte to the character with the same code point. Bytes 0 to 127 come
            ' out as ASCII, and a byte such as 0xE9 becomes U+00E9 rather than being decoded as
            ' part of a multi-byte sequence.
            resultString.Append(ChrW(b))
        Next
        ' Reading stops at the first NUL, so bytes after the terminator are not kept. For
        ' example "2","0","1",0,0,... gives "201".
        Return resultString.ToString()
    End Function

    ''' <summary>
    ''' Reads the same 30-byte window as the number getters, up to the first NUL, so any name longer
    ''' than 30 bytes comes back cut to 30.
    ''' </summary>
    Public Function _GetDeviceName(pEvent As IntPtr) As String
        Dim ptr As IntPtr = _SX_GetDeviceName(pEvent)
        Dim resultString As New StringBuilder()

        For i As Integer = 0 To 29 ''max length of a buffer (phone number) is 30 BCDs (Binary-Coded Decimals)
            ' Reads a new buffer pointer for the name field; nothing from the number getters is
            ' reused.
            Dim b As Byte = Marshal.ReadByte(ptr, i)
            ' If the very first byte is NUL, the loop ends at once and the function returns an
            ' empty string.
            If b = 0 Then Exit For
            resultString.Append(ChrW(b))
        Next
        Return resultString.ToString()
    End Function

    ''' <summary>
    ''' Same 30-byte read, up to the first NUL, as _GetDeviceNumber, applied to the other party in
    ''' the event.
    ''' </summary>
    Public Function _GetOtherDeviceNumber(pEvent As IntPtr) As String
        Dim ptr As IntPtr = _SX_GetOtherDeviceNumber(pEvent)
        Dim resultString As New StringBuilder()

        ' If none of the first 30 bytes is NUL, the loop runs to i = 29 and returns all 30
        ' characters without looking for a terminator further on.
        For i As Integer = 0 To 29 ''max length of a buffer (phone number) is 30 BCDs (Binary-Coded Decimals)
            Dim b As Byte = Marshal.ReadByte(ptr, i)
            If b = 0 Then Exit For
            resultString.Append(ChrW(b))
        Next
        Return resultString.ToString()
    End Function

    ''' <summary>
    ''' Same 30-byte read, up to the first NUL, as _GetDeviceName, applied to the other party in the
    ''' event.
    ''' </summary>
    Public Function _GetOtherDeviceName(pEvent As IntPtr) As String
        Dim ptr As IntPtr = _SX_GetOtherDeviceName(pEvent)
        Dim resultString As New StringBuilder()

        For i As Integer = 0 To 29 ''max length of a buffer (phone number) is 30 BCDs (Binary-Coded Decimals)
            ' Bytes are taken one by one with no multi-byte decoding, so a name stored as UTF-8
            ' comes back with one character per byte.
            Dim b As Byte = Marshal.ReadByte(ptr, i)
            If b = 0 Then Exit For
            resultString.Append(ChrW(b))
        Next
        Return resultString.ToString()
    End Function

    ''' <summary>
    ''' Integer codes that no wrapper in this class takes as an argument. Members are not listed in
    ''' numeric order, so look a code up by name, not by position.
    ''' </summary>
    Public Enum Constants
        SX_ABORT = 2001
        SX_ACCOUNT_CODE = 2030
        SX_ACD2_PATH_DN = 2069
        SX_ACD2_GROUP_DN = 2070
        SX_ADAPTER_IPADDRESS = 2113
        SX_ALL_ACD_DEVICES = 2006
        SX_ALL_TRUNKS = 2007
        SX_ATTRIBUTE = 2020
        SX_BLOCKING_TIME = 2078
        SX_CALL_CAUSE = 2017
        SX_CALL_ID = 2023
        SX_CALLER_MAIN_DN = 2036
        SX_CALLER_SUB_DN = 2037
        SX_CALLER_NAME = 2038
        SX_CALLER_FIRST_NAME = 2039
        SX_CALLER_MIDDLE_NAME = 2040
        SX_CALLER_LAST_NAME = 2041
        SX_CALLBACK_DATA_PTR = 2043
        SX_CALLS_WAITING_PTR = 2058
        SX_CALLBACK_PROC = 2065
        SX_CALLING_LINE_CATEGORY = 2119
        SX_CLOSE = 2000
        SX_CMD_RESPONSE_PROC = 2081
        SX_COMMS_ERROR_DATA_PTR = 2044
        SX_COMMS_ERROR_PROC = 2063
        SX_COMPACT_MESSAGING = 2108
        SX_DEVICE_TYPE = 2072
        SX_DN = 2029
        SX_DTMF_STRING = 2047
        SX_ERROR_CODE = 2012
        SX_EVENT = 2013
        SX_EVENT_MASK = 2022
        SX_EXIT = 2011
        SX_FEAT_ACD_LOGIN = 2031
        SX_FEAT_ACD_LOGIN_PTR = 2050
        SX_FEAT_ACD_MAKE_BUSY = 2003
        SX_FEAT_ACD_MAKE_BUSY_PTR = 2051
        SX_FEAT_ACD_MKBSY_CODE = 2114
        SX_FEAT_ACD_WORK_TIMER = 2005
        SX_FEAT_AUTO_ANSWER = 2004
        SX_FEAT_AUTO_ANSWER_PTR = 2052
        SX_FEAT_CFALWAYS = 2090
        SX_FEAT_CFALWAYS_PTR = 2096
        SX_FEAT_CFBUSYEXT = 2088
        SX_FEAT_CFBUSYINT = 2089
        SX_FEAT_CFBUSYEXT_PTR = 2094
        SX_FEAT_CFBUSYINT_PTR = 2095
        SX_FEAT_CFNAEXT = 2086
        SX_FEAT_CFNAINT = 2087
        SX_FEAT_CFNABUSY = 2091
        SX_FEAT_CFNAEXT_PTR = 2092
        SX_FEAT_CFNAINT_PTR = 2093
        SX_FEAT_DND = 2015
        SX_FEAT_DND_PTR = 2049
        SX_FEAT_MSGWAITIND = 2097
        SX_FEAT_MSGWAITIND_PTR = 2098
        SX_FEAT_HOTDESK_USER_LOGIN = 2128
        SX_FEAT_HOTDESK_USER_LOGIN_NO_PIN = 2170
        SX_FEAT_HOTDESK_USER_LOGIN_PTR = 2129
        SX_FEAT_HOTDESK_PIN_TEST = 2130
        SX_FEAT_HOTDESK_PIN_TEST_PTR = 2131
        SX_FEAT_TRUNK_MAKE_BUSY = 2067
        SX_FEAT_TRUNK_MAKE_BUSY_PTR = 2068
        SX_FEATURE = 2014
        SX_GROUP_MEMBER = 2035
        SX_HELD_CALL_ID = 2025
        SX_INTERSECT_DN = 2034
        SX_KEEPALIVE_INTERVAL = 2110
        SX_LINE_INFO_PTR = 2105
        SX_LINE_TYPE_PTR = 2106
        SX_LINE_NAME_PTR = 2107
        SX_MEMBERS_BUSY_PTR = 2057
        SX_MEMBERS_DND_PTR = 2059
        SX_MEMBERS_IDLE_PTR = 2060
        SX_MEMBERS_LOGGED_IN_PTR = 2056
        SX_MONITOR_HANDLE = 2042
        SX_MSG_CALL_ME_BACK = 2102
        SX_NON_BLK_CMD_ID_PTR = 2079
        SX_NUMBER_OF_MEMBERS_PTR = 2055
        SX_NUMBER_OF_LINES_PTR = 2104
        SX_PBX_ID = 2028
        SX_PBX_HANDLE = 2048
        SX_PBX_HANDLE_PTR = 2061
        SX_PBX_IPADDRESS = 2111
        SX_RECONNECT_CALL_ID = 2026
        SX_RESILIENT_MONITORS = 2120
        SX_SERVICE = 2019
        SX_SOURCE_DN = 2045
        SX_SOURCE_INTERSECT_DN = 2046
        SX_STANDARD_CMD_RESPONSE_EVENT = 2100
        SX_STATE = 2018
        SX_TRUNK_NUMBER = 2016
        SX_TRUNK_TYPE = 2071
        SX_LOG_DIR = 2132
        SX_RESILIENT_CACHE_DIR = 2133
        SX_EXCEPTION_CALLBACK = 2134
        SX_GROUP_PRESENCE_PTR = 2135
        SX_GROUP_PRESENCE = 2136
        SX_INVOKER_DN = 2137
        SX_ALL_ACD_GROUPS_PRESENCE = 2138
        SX_MEMBERS_LOGGED_IN_AND_PRESENT_PTR = 2139
        SX_ACD2_DN = 2140
        SX_ACD_EXPRESS_DN = 2141
        SX_ALL_ACD_EXPRESS_DEVICES = 2142
        SX_SNAPSHOT_INFO_PTR = 2143
        SX_ALL_PRG_PRESENCE = 2144
        SX_PEER_NAME = 2145
        SX_GLOBAL_CALL_ID = 2146
        SX_SNAPSHOT_PEER_INFO_PTR = 2147
        SX_PEER_TYPE = 2148
        SX_PEER_TRUNK_TYPE = 2149
        SX_PEER_STATE = 2150
        SX_FEAT_EXT_ACD_LOGIN = 2151
        SX_FEAT_EXT_HOTDESK_USER_LOGIN = 2152
        SX_FEAT_RESEIZE_TIMER = 2153
        SX_COMPANY_NAME = 2154
        SX_APPLICATION_NAME = 2155
        SX_HUNT_GROUP_TYPE = 2156
        SX_HUNT_GROUP_MODE = 2157
        SX_COACH_ENABLE = 2158
        SX_COACH_CALL = 2160
        SX_COACH_ALL = 2159
        SX_ALL_BRIDGE = 2161
        SX_PNI_DIGITS = 2163
        SX_PNI_SUPPORT = 2164
        SX_UTF8_SUPPORT = 2165
        SX_APP_LOGIN_ID = 2166
        SX_APP_PASSWORD = 2167
        ''' <summary>
        ''' These two MT_ members use the same 2000-range numbering as the SX_ members, falling
        ''' between 2120 and 2128.
        ''' </summary>
        MT_TWIN_NUMBER = 2126
        MT_TWIN_NAME = 2127
    End Enum
    ''' <summary>
    ''' The values _GetEventType returns. Codes run from 3001 to 3041, with nothing between 3035 and
    ''' 3040.
    ''' </summary>
    Public Enum EventType
        AccountCodeSetEvent = 3022
        ACD2PathEvent = 3030
        ACD2GroupEvent = 3031
        GroupEvent = 3032
        ACDAgentFeatureEvent = 3028
        ActivateFeatureEvent = 3027
        CallClearedEvent = 3001
        CallConferencedEvent = 3002
        CallDeliveredEvent = 3003
        CallDivertedEvent = 3004
        CallEstablishedEvent = 3005
        CallFailedEvent = 3006
        CallHeldEvent = 3007
        CallOriginatedEvent = 3008
        CallQueuedEvent = 3009
        CallReceivedEvent = 3010
        CallRetrievedEvent = 3011
        CallTransferredEvent = 3012
        CmdResponseEvent = 3021
        ConferenceHeldEvent = 3020
        ConferenceFeatureEvent = 3024
        DeviceDroppedEvent = 3013
        ExtensionInUseEvent = 3014
        ForwardFeatureEvent = 3029
        InServiceEvent = 3015
        MonitorSetEvent = 3016
        OutOfServiceEvent = 3017
        RemotePartyUpdateEvent = 3025
        ResilientDeviceEvent = 3026
        RoutingDeviceEvent = 3023
        TrunkDigitsOutpulsedEvent = 3034
        WorkTimerExpiredEvent = 3018
        UserIdFeatureEvent = 3019
        GroupPresenceFeatureEvent = 3033
        ACDExpressGroupEvent = 3035
        InformationUpdateEvent = 3040
        BridgeFeatureEvent = 3041
    End Enum
    ''' <summary>
    ''' Small codes from _GetState, written in hex. No member has the value 3, so a raw 3 becomes an
    ''' unnamed StateEnum.
    ''' </summary>
    Public Enum StateEnum
        NilState = &H0
        DeliveredState = &H1
        EstablishedState = &H2
        FailedState = &H4
        HeldState = &H5
        IdleState = &H6
        OriginatedState = &H7
        OutOfServiceState = &H8
        QueuedState = &H9
        ReceivedState = &HA
        UnavailableState = &HB
        FeatureDisabled = &HC
        FeatureEnabled = &HD
        ExtensionInUseState = &HE
    End Enum
    ''' <summary>
    ''' Compared against the widened UShort from _GetEventCause. The trailing notes give the decimal
    ''' form of some of the hex literals.
    ''' </summary>
    Public Enum CauseEnum
        NilCause = &H0
        AccountCodeSet = &H18A
        ACDAgentTimeout = &H17D
        ACDCallQueued = &H121
        ACDCallDelivered = &H125
        ACDCallAbandoned = &H135
        ACDCallQueuedFailed = &H151
        ACDCallQueuedOverflowed = &H155
        ACDCallRedirected = &H159
        ACDCallReceived = &H181
        ACDCallClearInvoked = &H139
        ACDRemoteCallQueued = &H1C1
        ACDRemoteCallDequeued = &H1C5  ' =453
        ACDRemoteCallDistributed = &H1C9
        ACDHelpCall = &HB1 '=177
        ACDInterflowedDisconnected = &H15D
        ACDInterflowedRerouted = &H161
        ACDRadStarted = &H13D
        ACDRequest = &H165
        ACDRequestDisconnected = &H169
        ACDRequestRerouted = &H16D
        ACDRequeueRequest = &H171
        ACDRequeueRequestDisconnected = &H175
        ACDRequeueRequestRerouted = &H179
        ACDSilentMonitorEstablished = &H11A 'CUSIQ event
        ACDSilentMonitorDropped = &H1BD ' this 445 is equivalent to 0x1BD in hex
        ACDSilentMonitorMemberDropped = &H1BD
        ACDSilentMonitor = &H11D  'CUSIQ event
        ACDSilentMonitorInvoked = &H1E
        AlternateCallInvoked = &HE2
        Answered = &H49
        AnswerInvoked = &H4E
        CallbackInvoked = &H92
        CallbackMatured = &HB5
        CallQueued = &HA4
        CallIsWaiting = &HA9 'Attendant queue
        Cleared = &H5
        MemberAnswered = &H24D
        ClearInvoked = &HA
        ConferenceCallHeld = &H1F1
        ConferenceCallRetrieved = &H1F5  '501
        ConferenceConsHeld = &H1E9   ' 489
        ConferenceConsRetrieved = &H1ED
        Conferenced = &HD
        ConferenceEstablished = &H1E1
        ConferenceInvoked = &H12
        ConferenceMemberAdded = &H1E5
        ConferenceMemberDropped = &HF1
        ConferenceMonitorSet = &H1DD 'Conference established, conference member disconnected. Not a conference master
        ConferenceRemoteUpdate = &H1FD
        ConferenceSplit = &H51 'leaves person 2
        ConferenceSplitInvoked = &H56 'take back call to speak, CUSIQ event
        ConferenceTransferred = &H1F9
        ConfRetrieveInvoked = &H1B5
        ConsHold = &H85     ' 133
        ConsHoldInvoked = &H251
        ConsCallInvoked = &H96
        ConsHeldPartyDropped = &HF5
        ControllerCommsFailed = &H208
        ControllerCommsRestored = &H20C
        Delivered = &H20
        DestinationBusy = &H64
        DestinationDoNotDisturb = &H68
        DestinationNotObtainable = &H6C
        DestinationUnavailable = &H184
        DeviceInService = &H10E
        DeviceOutOfService = &H116
        DivertedAlwaysFrom = &HB9
        DivertedAlwaysTo = &H24
        DivertedNoAnswerFrom = &HBD
        DivertedNoAnswerTo = &H28
        DivertedNoAnswerAway = &H3C
        DivertedOnBusyFrom = &HC1
        DivertedOnBusyTo = &H2C
        DivertedPickupAway = &H41
        ErrorDetected = &H70
        ExtensionInUse = &H108
        HardHeldPartyDropped = &HF9
        HardHold = &H89
        HardHoldInvoked = &H8E
        HardHoldRetrieve = &H1B9
        Intrusion = &H15
        IntrusionInvoked = &H1A
        InvalidAccountCode = &H74
        MonitorSet = &H110
        NetworkBusy = &H144
        NetworkCongestion = &H14C
        NetworkNotObtainable = &H148
        NewCallInvoked = &H9E
        NewCall = &HC5
        NoAnswer = &H78
        NoSuchNumber = &H7C
        ONSCallOriginated = &H1D4 'com.genband.mitai.MiTAIConstants.ONSCallOriginated
        OtherDeviceCleared = &HA1
        OtherDeviceDropped = &HFD
        Pickup = &H59
        PickupInvoked = &H5E
        PrivilegeViolation = &H80
        QueuedPartyDropped = &H101
        RADUnavailable = &H202
        RecallHeldParty = &HC9
        RedirectedAway = &H44
        RedirectedFrom = &HCD
        RedirectedHandoff = &H214
        RedirectedOnError = &H30
        RedirectedTo = &H34
        RemotePartyUpdated = &H1D9
        GlobalCallIDUpdated = &H219
        CallDistributed = &H21D
        CallAnswered = &H221
        CallDisconnected = &H225
        CallOverflowed = &H229
        CallWaitingPartyDisconnected = &H22D
        CFNACallQueued = &H231
        CFACallQueued = &H235
        CFBCallQueued = &H239
        CFADestinationBusy = &H23C
        CFBDestinationBusy = &H240
        Retrieve = &HE5
        RetrieveInvoked = &HEA
        RoutingDeviceCallQueued = &H18D
        RoutingDeviceCallOverflow = &H191
        RoutingDeviceCallRerouted = &H195
        RoutingDeviceCallAbandoned = &H199
        RoutingDeviceCFALWAYSCallQueued = &H1AD
        RoutingDeviceCFBUSYCallQueued = &H1A5
        RoutingDeviceCFNOANSCallQueued = &H1A9
        RoutingDeviceRadStarted = &H1B1
        RoutingDeviceReroutedCallQueued = &H1A1
        RoutingDeviceTransCallQueued = &H19D
        SecondaryControllerCommsFailed = &H210
        SecondaryMonitorSet = &H204
        SupervisedTransfer = &H61
        TapCall = &H1D1
        ThisDeviceDropped = &H106
        TransferInvoked = &HEE
        TransferRecallNoAnswer = &HD1
        TransferRecallOnBusy = &HD5
        TransferToBusy = &HAD
        TransferredCall = &HD9
        TrunkDigitsOutpulsed = &H244
        TrunksBusy = &H1CC
        UnsupervisedTransfer = &H38
        WaitingCallRinging = &HDD
        WorkTimerExpired = &H142
        HandoffPush = &H248
        PeerInService = &H254
        PeerOutOfService = &H258
        EHDUAccess = &H25C
        EHDUCallback = &H260
        CallingNameUpdated = &H265
        FeaturesAllowedChanged = &H26A
        BargeInvoked = &H26E
    End Enum

    ''' <summary>
    ''' nHandset sets the slot count: ReDim to nHandset - 1 gives indexes 0 to nHandset - 1, so 4
    ''' gives 0 to 3. A value of 0 gives an empty array, and then every indexed call throws.
    ''' </summary>
    Public Sub New(nHandset As Integer)

        ' This runs on every construction and the field is Shared, so making a second wrapper
        ' clears the handle the first one opened, as far as managed code can see.
        hPbxObject = IntPtr.Zero
        ' ReDim without Preserve makes a fresh array in which every slot is IntPtr.Zero. Any
        ' monitor handles an earlier instance stored in the shared array are lost.
        ReDim hMonitorObject(nHandset - 1)

    End Sub

End Class
