' Represents one side of a call, either the caller or the destination. It holds the displayed name
' and number, the set of addresses and ports where this side receives audio, media settings,
' device identity and collected DTMF keypresses. The owning call decides the role: setters and
' address methods compare this object by reference with the parent's Caller to pick which debug
' message to log, and OtherParty uses the same test to return the opposite side. The stored
' receive addresses and the current RTP stream feed the matching functions, which decide whether a
' packet's address, port or stream identifier belongs to this party. UDP listeners opened by
' UDPPortListen sit in one list, guarded by a lock that RemoveIncomingRTPAudio also takes.
Option Explicit On
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports App.Text

<Serializable()> Public NotInheritable Class CallPartyClass

    Private mReserved As Boolean = False
    Private mParent As CallClass = Nothing
    Private mName As String = String.Empty
    Private mPhonenumber As String = String.Empty
    ''' <summary>
    ''' Ordered list of unique IP/port pairs where this party receives audio. Entry 0 is the first
    ''' pair added since the last clear and is the one reported as primary.
    ''' </summary>
    Private mRXAudioAddresses As New List(Of KeyValuePair(Of String, Integer))
    ''' <summary>
    ''' Nothing means no primary has been chosen yet. RXAudioAddressAdd sets it only in that state
    ''' and RXAudioAddressClear resets it, so it mirrors the first pair of the list.
    ''' </summary>
    Private mPrimaryRXAddress As String = Nothing
    Private mPrimaryRXPort As Integer = 0
    Private mRXAudioCrypto As SIPSDPAttribute.Crypto = Nothing
    Private mRXAudioFormat As RTPAudioType = RTPAudioType.Unknown
    Private mSDPSessionID As UInteger = 0
    Private mIPAddress As String = String.Empty
    Private mMACAddress As String = String.Empty
    Private mDeviceID As String = String.Empty

    ''' <summary>
    ''' Holds the listeners opened by UDPPortListen. The list object itself is the lock shared with
    ''' RemoveIncomingRTPAudio.
    ''' </summary>
    Private mUdpClients As List(Of UdpClient) = New List(Of UdpClient)

    ''' <summary>
    ''' Built with Me so that the keypress logging in DTMFEventsClass.Add can describe this party
    ''' through ToString.
    ''' </summary>
    Public DTMFEvents As DTMFEventsClass = New DTMFEventsClass(Me)
    Private mDTMFLastEndDuration As Integer = 0

    ''' <summary>
    ''' Current RTP stream of this party, read by MatchesCurrentSynchronizationSourceIdentifier.
    ''' </summary>
    Public mRTPStreamClass As New RTPStreamClass

    'Last sign of life (Any Tx meeasage from thie CallParty)
    Private mLastActivityUTC As DateTime = DateTime.UtcNow

    'For knowing that a message is about this party i.e. sender/receiver ID
    Private mSCCPPassThruPartyID As Int64 = 0

    Private mFoundByTXPort As Boolean = False

    Private mSIPTag As String = String.Empty
    Private mH323EndpointIPAddress As String = String.Empty


    ''' <summary>
    ''' All state comes from the field initializers. Parent is assigned afterwards, and until it is
    ''' set the setters update values without logging.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' One keypress with its time in milliseconds after call start, exactly as passed to
    ''' DTMFEventsClass.Add.
    ''' </summary>
    Public Class DTMFEventClass
        Private mTimeMs As Int64 = 0
        Private mKeypress As String = String.Empty

        Public Property TimeMs() As Int64
            Get
                Return Me.mTimeMs
            End Get
            Set(value As Int64)
                Me.mTimeMs = value
            End Set
        End Property

        Public Property Keypress() As String
            Get
                Return Me.mKeypress
            End Get
            Set(value As String)
                Me.mKeypress = value
            End Set
        End Property

        Public Sub New(lTimeMs As Int64, sKeypress As String)
            TimeMs = lTimeMs
            Keypress = sKeypress
        End Sub
    End Class

    ''' <summary>
    ''' Collects keypresses in arrival order and hands them back sorted by time. The parent link is
    ''' used only to name the party in debug logs.
    ''' </summary>
    Public Class DTMFEventsClass
        Private mParent As CallPartyClass = Nothing
        Private Property Parent() As CallPartyClass
            Get
                Return Me.mParent
            End Get
            Set(value As CallPartyClass)
                Me.mParent = value
            End Set
        End Property

        Private mEvents As New List(Of DTMFEventClass)

        ''' <summary>
        ''' Without a parent, Add still records keys but writes no log lines.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(oCallParty As CallPartyClass)
            Parent = oCallParty
        End Sub

        Public Sub Clear()
            mEvents.Clear()
        End Sub

        Public Function Count() As Integer
            Return mEvents.Count
        End Function

        'To use to send DTMF Over SIP+RTP Audio instead
        Public Sub Add(lTimeAfterCallStartMs As Int64, cKey As Char)
            mEvents.Add(New DTMFEventClass(lTimeAfterCallStartMs, cKey))
        End Sub

        'To use to send KEYPRESS DTMF Over Signaling
        Public Sub Add(lTimeAfterCallStartMs As Int64, cKeypress As String)
            ' Nothing or empty input records nothing. Otherwise each character becomes its own
            ' event, all sharing one timestamp: "12" at 500 ms adds "1" and "2", both at 500.
            If cKeypress Is Nothing OrElse cKeypress.Length = 0 Then Exit Sub

            For Each cKey As Char In cKeypress
                mEvents.Add(New DTMFEventClass(lTimeAfterCallStartMs, cKey))
                If Parent IsNot Nothing Then
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.ToString & StringTable.GetString3636() & cKey & StringTable.CachedString595())
                End If
            Next
        End Sub

        'Simpler returnables
        Public Function KeysOnly() As String
            ' Concatenates keys in time order. With events 1 at 500, 2 at 500 and 9 at 200, the
            ' result is "912", because equal times keep their insertion order.
            Dim sKeysOnly As String = String.Empty

            For Each Evt As DTMFEventClass In OrderedEvents()
                sKeysOnly &= Evt.Keypress
            Next
            Return sKeysOnly
        End Function

        Public Function OrderedEvents() As DTMFEventClass()
            If mEvents Is Nothing Then Return New DTMFEventClass() {}
            ' The LINQ ordering is stable, so keys with equal times stay in the order they were
            ' added. The result is a new array, so changing it does not touch the stored list.
            Return (From CL In mEvents Order By CL.TimeMs Select CL).ToArray
        End Function

    End Class

    ''' <summary>
    ''' Call that owns this party. While it is Nothing, setters and address methods update state but
    ''' skip logging.
    ''' </summary>
    Public Property Parent() As CallClass
        Get
            Return mParent
        End Get
        Set(value As CallClass)
            mParent = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal sPropertyValue As String)
            Dim sLowercase As String

            ' Nothing is rejected so the lowercasing below cannot fail. An empty string is
            ' accepted and clears the name.
            If sPropertyValue Is Nothing Then Throw New ArgumentNullException(StringTable.GetText1943())

            sLowercase = sPropertyValue.ToLower
            '### Strip out Opentap's names for Private/Unavailable
            If sLowercase.Equals(StringTable.LazyString1554()) Or sLowercase.Equals(StringTable.CachedString760()) Then sPropertyValue = String.Empty
            '^^^ Otherwise it will display its name of its perception of the destination as the caller

            '##### Nothing changed, so do nothing
            If mName = sPropertyValue Then Exit Property
            '^^^^^ Nothing changed, so do nothing
            mName = sPropertyValue
            If Parent Is Nothing Then Exit Property
            ' Reference identity with the parent's Caller selects the caller-side messages. Any
            ' other party, including one not yet attached as Destination, gets the destination
            ' messages.
            If Object.ReferenceEquals(Parent.Caller, Me) Then
                '##### The caller (CallParty) is the sender about which is being updated
                If sPropertyValue.Length = 0 Then
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2626())
                Else
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2583() & sPropertyValue & StringTable.CachedString59())
                End If
                '^^^^^ The caller (CallParty) is the sender about which is being updated
            Else
                '##### The destination (CallParty) is the receiver about which is being updated
                If sPropertyValue.Length = 0 Then
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2627())
                Else
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2586() & sPropertyValue & StringTable.CachedString59())
                End If
                '^^^^^ The destination (CallParty) is the receiver about which is being updated
            End If
        End Set
    End Property

    Public Property Phonenumber() As String
        Get
            Return mPhonenumber
        End Get
        Set(ByVal sPropertyValue As String)
            Dim sLowercase As String

            ' Applies the same placeholder blanking, change check and role-based logging as Name,
            ' this time to the number.
            sLowercase = sPropertyValue.ToLower
            '### Strip out Opentap's names for Private/Unavailable
            If sLowercase.Equals(StringTable.LazyString1554()) Or sLowercase.Equals(StringTable.CachedString760()) Then sPropertyValue = String.Empty
            '^^^ Otherwise it will display its name of its perception of the destination as the caller

            '##### Nothing changed, so do nothing
            If mPhonenumber = sPropertyValue Then Exit Property
            '^^^^^ Nothing changed, so do nothing
            mPhonenumber = sPropertyValue
            If Parent Is Nothing Then Exit Property
            If Object.ReferenceEquals(Parent.Caller, Me) Then
                '##### The caller (CallParty) is the sender about which is being updated
                If sPropertyValue.Length = 0 Then
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2628())
                Else
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString1233() & sPropertyValue & StringTable.CachedString59())
                End If
                '^^^^^ The caller (CallParty) is the sender about which is being updated
            Else
                '##### The destination (CallParty) is the receiver about which is being updated
                If sPropertyValue.Length = 0 Then
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2629())
                Else
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString1232() & sPropertyValue & StringTable.CachedString59())
                End If
                '^^^^^ The destination (CallParty) is the receiver about which is being updated
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pairs compare by both address text and port. The same address on a new port becomes a
    ''' separate entry, while an exact repeat is ignored and logs nothing.
    ''' </summary>
    Public Sub RXAudioAddressAdd(IPAddress As String, Port As Integer)

        If mRXAudioAddresses Is Nothing OrElse Not mRXAudioAddresses.Contains(New KeyValuePair(Of String, Integer)(IPAddress, Port)) Then
            '##### Add the host if not already there, or if its the first time
            mRXAudioAddresses.Add(New KeyValuePair(Of String, Integer)(IPAddress, Port))
            '##### Specify the primary Host/Port
            If mPrimaryRXAddress Is Nothing Then
                mPrimaryRXAddress = IPAddress
                mPrimaryRXPort = Port
            End If
            If Parent IsNot Nothing Then
                If mRXAudioAddresses.Count = 1 Then
                    '##### Updating this RX address is the first one, so specify the primary Address/port
                    If Object.ReferenceEquals(Parent.Caller, Me) Then
                        Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2630() & IPAddress & StringTable.CachedString222() & Port.ToString & StringTable.CachedString59())
                    Else
                        Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2631() & IPAddress & StringTable.CachedString222() & Port.ToString & StringTable.CachedString59())
                    End If
                    '^^^^^ Updating this RX address is the first one, so specify the primary Address/port
                Else
                    '##### The table of RXAudio is not empty, dump it to the debug
                    Dim sTable() As String = (From tp In mRXAudioAddresses Select tp.Key & StringTable.CachedString222() & tp.Value.ToString).ToArray
                    If Object.ReferenceEquals(Parent.Caller, Me) Then
                        Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2632() & IPAddress & StringTable.CachedString222() & Port.ToString & StringTable.GetString2633() & mRXAudioAddresses.Count.ToString & StringTable.GetString2634() & String.Join(StringTable.CachedString146(), sTable) & StringTable.CachedString59())
                    Else
                        Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2635() & IPAddress & StringTable.CachedString222() & Port.ToString & StringTable.GetString2633() & mRXAudioAddresses.Count.ToString & StringTable.GetString2634() & String.Join(StringTable.CachedString146(), sTable) & StringTable.CachedString59())
                    End If
                    '^^^^^ The table of RXAudio is not empty, dump it to the debug
                End If
            End If
        End If

    End Sub

    Public Sub RXAudioAddressClear()
        ' The early return on an empty list means that clearing twice logs only once.
        If mRXAudioAddresses.Count = 0 Then Exit Sub

        '##### Clear all previous
        mRXAudioAddresses.Clear()
        ' Resetting the primary lets the next RXAudioAddressAdd choose a new one from its own
        ' pair.
        mPrimaryRXAddress = Nothing
        mPrimaryRXPort = 0
        If Parent Is Nothing Then Exit Sub
        If Object.ReferenceEquals(Parent.Caller, Me) Then
            '##### The caller (CallParty) is the sender who has been updated
            Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2636())
            '^^^^^ The caller (CallParty) is the sender who has been updated
        Else
            '##### The destination (CallParty) is the receiver who has been updated
            Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2637())
            '^^^^^ The destination (CallParty) is the receiver who has been updated
        End If

    End Sub

    Public Function RXAudioAddressCount() As Integer
        If mRXAudioAddresses Is Nothing Then Return 0
        Return mRXAudioAddresses.Count
    End Function

    Public Function RXAudioAddressContains(IPAddress As String) As Boolean

        If mRXAudioAddresses Is Nothing OrElse mRXAudioAddresses.Count = 0 Then Return False
        ' Matches the address on any port. String.Equals here is ordinal and case-sensitive.
        For Each kvp In mRXAudioAddresses
            If kvp.Key.Equals(IPAddress) Then Return True
        Next
        Return False
    End Function

    Public Function RXAudioAddressContains(IPAddress As String, Port As Integer) As Boolean

        If mRXAudioAddresses Is Nothing OrElse mRXAudioAddresses.Count = 0 Then Return False
        ' Both the address and the port must match the same stored pair.
        Return mRXAudioAddresses.Contains(New KeyValuePair(Of String, Integer)(IPAddress, Port))

    End Function

    ''' <summary>
    ''' True when at least one of the given pairs is stored; the first hit ends the search.
    ''' </summary>
    Public Function RXAudioAddressContains(MediaPoints() As KeyValuePair(Of String, Integer)) As Boolean

        If mRXAudioAddresses Is Nothing OrElse mRXAudioAddresses.Count = 0 Then Return False
        '##### Check if ANY of the media points match
        For Each MePoint In MediaPoints
            If mRXAudioAddresses.Contains(MePoint) Then Return True
        Next
        '^^^^^ Check if ANY of the media points match
        Return False

    End Function

    ''' <summary>
    ''' Returns 0 when nothing is stored; otherwise the port of the oldest pair since the last
    ''' clear.
    ''' </summary>
    Public Function RXAudioAddressFirstEntryPort() As Integer
        If mRXAudioAddresses Is Nothing OrElse mRXAudioAddresses.Count = 0 Then Return 0
        Return mRXAudioAddresses(0).Value
    End Function

    ''' <summary>
    ''' Matches the port on any address.
    ''' </summary>
    Public Function RXAudioAddressContainsPort(Port As Integer) As Boolean

        If mRXAudioAddresses Is Nothing OrElse mRXAudioAddresses.Count = 0 Then Return False
        For Each kvp In mRXAudioAddresses
            If kvp.Value = Port Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Reads entry 0 rather than mPrimaryRXAddress. Both hold the same address, because the primary
    ''' is taken from the first add after a clear.
    ''' </summary>
    Public ReadOnly Property RXAudioAddressPrimary() As String
        Get
            If mRXAudioAddresses.Count = 0 Then Return Nothing
            Return mRXAudioAddresses(0).Key
        End Get
    End Property

    Public Property RXAudioCrypto() As SIPSDPAttribute.Crypto
        Get
            Return mRXAudioCrypto
        End Get
        Set(ByVal Value As SIPSDPAttribute.Crypto)
            mRXAudioCrypto = Value
        End Set
    End Property

    Public Property RXAudioFormat() As RTPAudioType
        Get
            Return mRXAudioFormat
        End Get
        Set(ByVal Value As RTPAudioType)
            mRXAudioFormat = Value
        End Set
    End Property

    Public Property SDPSessionID() As UInteger
        Get
            Return mSDPSessionID
        End Get
        Set(ByVal Value As UInteger)
            mSDPSessionID = Value
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            Return mIPAddress
        End Get
        Set(ByVal Value As String)
            mIPAddress = Value
        End Set
    End Property

    Public Property MACAddress As String
        Get
            Return mMACAddress
        End Get
        Set(ByVal Value As String)
            mMACAddress = Value
        End Set
    End Property

    Public Property DeviceID() As String
        Get
            Return mDeviceID
        End Get
        Set(ByVal Value As String)
            mDeviceID = Value
        End Set
    End Property

    ''' <summary>
    ''' Binds an IPv4 UDP socket to the given local port. Failures, such as a port already in use,
    ''' raise an exception that is logged here and not rethrown, so the caller sees no error.
    ''' </summary>
    Public Sub UDPPortListen(iPort As Integer)
        Dim client As UdpClient
        Try
            client = New UdpClient(iPort, Sockets.AddressFamily.InterNetwork)
            If client Is Nothing Then
                Main.hLog.LogNormal(StringTable.GetString2638() & iPort.ToString & StringTable.CachedString59())
                Exit Sub
            Else
                ' Added under the list's lock so the list cannot change while
                ' RemoveIncomingRTPAudio iterates it.
                SyncLock mUdpClients
                    mUdpClients.Add(client)
                End SyncLock
                If Object.ReferenceEquals(Parent.Caller, Me) Then
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2639() & iPort.ToString & StringTable.CachedString59())
                Else
                    Main.hLog.LogDebug(StringTable.CachedString182() & Parent.CallID & StringTable.GetString2640() & iPort.ToString & StringTable.CachedString59())
                End If
            End If
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString2641() & ex.Message & StringTable.CachedString59())
        End Try
    End Sub

    ''' <summary>
    ''' Reads and discards at most one waiting datagram per listener on each call. Checking
    ''' Available first keeps Receive from blocking on an idle socket. The lock is held for the
    ''' whole pass, so UDPPortListen waits until it ends.
    ''' </summary>
    Public Sub RemoveIncomingRTPAudio()
        Try
            SyncLock mUdpClients
                For Each UDPDefinition In mUdpClients
                    If UDPDefinition.Available > 0 Then
                        ' Receive needs an endpoint to fill in with the sender; Any and port 0
                        ' serve only as its starting value.
                        Dim RemoteIPEndpoint As New IPEndPoint(System.Net.IPAddress.Any, 0)
                        UDPDefinition.Receive(RemoteIPEndpoint)
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString2642() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try

    End Sub

    Public Property DTMFLastEndDuration As Integer
        Get
            Return mDTMFLastEndDuration
        End Get
        Set(value As Integer)
            mDTMFLastEndDuration = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at construction time in UTC and changes only when a caller assigns it.
    ''' </summary>
    Public Property LastActivityUTC() As Date
        Get
            Return mLastActivityUTC
        End Get
        Set(value As Date)
            mLastActivityUTC = value
        End Set
    End Property

    Public Property SCCPPassThruPartyID() As Long
        Get
            Return mSCCPPassThruPartyID
        End Get
        Set(value As Long)
            mSCCPPassThruPartyID = value
        End Set
    End Property

    Public Property FoundByTXPort() As Boolean
        Get
            Return mFoundByTXPort
        End Get
        Set(value As Boolean)
            mFoundByTXPort = value
        End Set
    End Property

    Public Property SIPTag() As String
        Get
            Return mSIPTag
        End Get
        Set(value As String)
            mSIPTag = value
        End Set
    End Property

    Public Property H323EndpointIPAddress() As String
        Get
            Return mH323EndpointIPAddress
        End Get
        Set(value As String)
            mH323EndpointIPAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses among four cases. Name only gives the name inside table-supplied wrapper text;
    ''' number only gives the number; neither gives a fixed placeholder; both give the number, a
    ''' separator, then the wrapped name. For example, number 100 with name Desk yields 100 followed
    ''' by Desk.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sName As String = String.Empty
        Try
            ' The four conditions cover every combination of empty and non-empty lengths, so
            ' exactly one branch runs.
            If Name.Length > 0 And Phonenumber.Length = 0 Then
                sName &= StringTable.LocalizedString2273() & Name & StringTable.LazyString1785()
            ElseIf Name.Length = 0 And Phonenumber.Length > 0 Then
                sName &= Phonenumber
            ElseIf Name.Length = 0 And Phonenumber.Length = 0 Then
                sName &= StringTable.LocalizedString2274()
            Else
                sName &= Phonenumber & StringTable.LazyString1485() & Name & StringTable.LazyString1785()
            End If
            Return sName
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString2643() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same any-port address test as RXAudioAddressContains, but a Nothing address returns False,
    ''' and any exception is logged and rethrown.
    ''' </summary>
    Public Function MatchesRXAudioAddress(IPAddress As String) As Boolean
        Try
            If IPAddress Is Nothing Then Return False
            If Me.mRXAudioAddresses Is Nothing Then Return False
            For Each kvp In mRXAudioAddresses
                If kvp.Key.Equals(IPAddress) Then Return True
            Next
            Return False
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString2644() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function

    Public Function MatchesRXAudioAddress(IPAddress As String, IPPort As Integer) As Boolean
        Try
            If IPAddress Is Nothing Then Return False
            If Me.mRXAudioAddresses Is Nothing Then Return False
            ' Lists of up to four pairs are compared element by element, port first and then
            ' address with an ordinal compare. Larger lists fall back to Contains, which gives the
            ' same answer.
            Select Case mRXAudioAddresses.Count
                Case 0
                    Return False
                Case 1
                    ' With exactly one pair, the primary fields equal that pair, since the primary
                    ' is set on the first add after a clear. That lets them be checked directly.
                    If Me.mPrimaryRXPort.Equals(IPPort) AndAlso Me.mPrimaryRXAddress IsNot Nothing AndAlso String.CompareOrdinal(Me.mPrimaryRXAddress, IPAddress) = 0 Then Return True
                    Return False
                Case 2
                    If mRXAudioAddresses(0).Value.Equals(IPPort) Then
                        If String.CompareOrdinal(mRXAudioAddresses(0).Key, IPAddress) = 0 Then Return True
                    End If
                    If mRXAudioAddresses(1).Value.Equals(IPPort) Then
                        If String.CompareOrdinal(mRXAudioAddresses(1).Key, IPAddress) = 0 Then Return True
                    End If
                    Return False
                Case 3
                    If mRXAudioAddresses(0).Value.Equals(IPPort) Then
                        If String.CompareOrdinal(mRXAudioAddresses(0).Key, IPAddress) = 0 Then Return True
                    End If
                    If mRXAudioAddresses(1).Value.Equals(IPPort) Then
                        If String.CompareOrdinal(mRXAudioAddresses(1).Key, IPAddress) = 0 Then Return True
                    End If
                    If mRXAudioAddresses(2).Value.Equals(IPPort) = True Then
                        If String.CompareOrdinal(mRXAudioAddresses(2).Key, IPAddress) = 0 Then Return True
                    End If
                    Return False
                Case 4
                    If mRXAudioAddresses(0).Value.Equals(IPPort) Then
                        If String.CompareOrdinal(mRXAudioAddresses(0).Key, IPAddress) = 0 Then Return True
                    End If
                    If mRXAudioAddresses(1).Value.Equals(IPPort) Then
                        If String.CompareOrdinal(mRXAudioAddresses(1).Key, IPAddress) = 0 Then Return True
                    End If
                    If mRXAudioAddresses(2).Value.Equals(IPPort) Then
                        If String.CompareOrdinal(mRXAudioAddresses(2).Key, IPAddress) = 0 Then Return True
                    End If
                    If mRXAudioAddresses(3).Value.Equals(IPPort) Then
                        If String.CompareOrdinal(mRXAudioAddresses(3).Key, IPAddress) = 0 Then Return True
                    End If
                    Return False
                Case Else
                    ' KeyValuePair equality compares the address with default string equality and
                    ' the port numerically, matching the ordinal checks above.
                    If Me.mRXAudioAddresses.Contains(New KeyValuePair(Of String, Integer)(IPAddress, IPPort)) Then Return True
                    Return False
            End Select
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString2644() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' True only when the stream's current identifier equals the given value. A missing stream
    ''' object gives False; exceptions are logged and rethrown.
    ''' </summary>
    Public Function MatchesCurrentSynchronizationSourceIdentifier(SynchronizationSourceIdentifier As Int64) As Boolean
        Try
            If mRTPStreamClass Is Nothing Then Return False
            If mRTPStreamClass.CurrentSynchronizationSourceIdentifier() = SynchronizationSourceIdentifier Then Return True
            Return False

        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString2645() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Matches in two ways. First, when both numbers are set, they either match through the shared
    ''' template rules or one side's number equals the other's name. Failing that, it matches when
    ''' both names are set and equal.
    ''' </summary>
    Public Function SamePartyByPhoneOrName(oOtherParty As CallPartyClass) As Boolean
        Try

            '##### Check phonenumber and name given to oOtherParty first
            If Phonenumber.Length > 0 AndAlso oOtherParty.Phonenumber.Length > 0 Then
                ' Example: this number 100 and the other party's name 100 match through the
                ' cross-check even when the template test on the two numbers fails. The
                ' cross-check only runs when both numbers are non-empty.
                If PhoneNumberMatchineUtilitiesModule.PhonenumbersMatchViaTemplates(Phonenumber, oOtherParty.Phonenumber) Then
                    Return True
                ElseIf Phonenumber = oOtherParty.Name OrElse Name = oOtherParty.Phonenumber Then
                    'Also check if the name matches the phonenumber (since we're presenting Phonenumber Above name and users may enter what they expect the name to be which may in fact be the phonenumber but inadvertently entered into the phonenumber field)
                    Return True
                End If
            End If
            ' Names are compared only when both are non-empty, so two unnamed parties never match
            ' through this line.
            If Name.Length > 0 AndAlso oOtherParty.Name.Length > 0 AndAlso Name = oOtherParty.Name Then Return True

            Return False
        Catch ex As Exception
            Main.hLog.LogNormal(StringTable.GetString2646() & ex.Message & StringTable.CachedString59())
            Throw
        End Try
    End Function

    Public Function OtherParty() As CallPartyClass
        ' A party without a parent has no other side, so this throws rather than returning
        ' Nothing.
        If Parent Is Nothing Then Throw New Exception(StringTable.GetString2647())
        ' Any party that is not the Caller by reference is treated as the destination and gets the
        ' Caller back.
        If Object.ReferenceEquals(Parent.Caller, Me) Then
            Return Parent.Destination
        Else
            Return Parent.Caller
        End If
    End Function

    ''' <summary>
    ''' Per-party store of completed RTP streams. The setter replaces the whole object rather than
    ''' merging into it.
    ''' </summary>
    Private mRTPStreamCompleteList As New RTPStreamCompleteListClass
    Public Property RTPStreamCompleteList() As RTPStreamCompleteListClass
        Get
            Return mRTPStreamCompleteList
        End Get
        Set(value As RTPStreamCompleteListClass)
            mRTPStreamCompleteList = value
        End Set
    End Property

End Class
