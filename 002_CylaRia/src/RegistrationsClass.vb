Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Web
Imports App.Text


''' <summary>
''' A thread safe list of Registrations.
''' </summary>
Public NotInheritable Class RegistrationsClass
    ''' <summary>
    ''' A single Registration.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable>
    Public Class RegistrationClass
        ''' <summary>
        ''' One phone registration. The update methods keep the string fields trimmed, but the
        ''' constructors store values as given.
        ''' </summary>
        Private _MACAddress As String
        Private _IPAddress As String
        Private _DisplayName As String
        Private _PhoneNumber As String
        Private _UserAgent As String
        Private _ExpiresDateTimeUTC As Date

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()
            ' Strings start empty rather than Nothing, so ToString and the update paths can call
            ' Length, Trim and Replace on fields never set.
            _MACAddress = String.Empty
            _IPAddress = String.Empty
            _DisplayName = String.Empty
            _PhoneNumber = String.Empty
            _UserAgent = String.Empty
            ' Date.MinValue counts as already expired, so the next sweep removes an entry whose
            ' expiry was never set.
            _ExpiresDateTimeUTC = Date.MinValue
        End Sub
        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <remarks></remarks>
        Sub New(sMACAddress As String, sIPAddress As String, sDisplayName As String, sPhoneNumber As String, sUserAgent As String, dExpiresDateTimeUTC As Date)
            Try
                _MACAddress = sMACAddress
                _IPAddress = sIPAddress
                _DisplayName = sDisplayName
                _PhoneNumber = sPhoneNumber
                _UserAgent = sUserAgent
                _ExpiresDateTimeUTC = dExpiresDateTimeUTC

            Catch ex As Exception
                hLog.LogNormal(StringTable.LazyString1515() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            End Try
        End Sub
        ''' <summary>
        ''' The MAC address.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property MACAddress() As String
            Get
                Return _MACAddress
            End Get
            Set(ByVal value As String)
                _MACAddress = value
            End Set
        End Property
        ''' <summary>
        ''' The IP address.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property IPAddress() As String
            Get
                Return _IPAddress
            End Get
            Set(ByVal value As String)
                _IPAddress = value
            End Set
        End Property
        ''' <summary>
        ''' The display name.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DisplayName() As String
            Get
                Return _DisplayName
            End Get
            Set(ByVal value As String)
                _DisplayName = value
            End Set
        End Property
        ''' <summary>
        ''' The phone number.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property PhoneNumber() As String
            Get
                Return _PhoneNumber
            End Get
            Set(ByVal value As String)
                _PhoneNumber = value
            End Set
        End Property
        ''' <summary>
        ''' The user agent.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property UserAgent() As String
            Get
                Return _UserAgent
            End Get
            Set(ByVal value As String)
                _UserAgent = value
            End Set
        End Property
        ''' <summary>
        ''' The expires UTC date and time.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ExpiresDateTimeUTC() As Date
            Get
                Return _ExpiresDateTimeUTC
            End Get
            Set(ByVal value As Date)
                _ExpiresDateTimeUTC = value
            End Set
        End Property
        ''' <summary>
        ''' Method to create a string representation of the object.
        ''' </summary>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String
            Try
                Dim sTemp As String = String.Empty
                ' Every string property must be non-Nothing, because Length on Nothing throws.
                ' Each field gives either its empty text or a label and its value.
                If PhoneNumber.Length = 0 Then
                    sTemp = sTemp & StringTable.PhoneEmptyText()
                Else
                    sTemp = sTemp & StringTable.PhoneLabel() & PhoneNumber
                End If
                If DisplayName.Length = 0 Then
                    sTemp = sTemp & StringTable.DisplayNameEmptyText()
                Else
                    ' A value containing this marker string is written with the quoted label and a
                    ' closing string; other values use the plain label.
                    If DisplayName.Contains(StringTable.CachedString698()) Then
                        sTemp = sTemp & StringTable.DisplayNameQuotedLabel() & DisplayName & StringTable.CachedString498()
                    Else
                        sTemp = sTemp & StringTable.DisplayNameLabel() & DisplayName
                    End If
                End If
                If IPAddress.Length = 0 Then
                    sTemp = sTemp & StringTable.IpAddressEmptyText()
                Else
                    sTemp = sTemp & StringTable.IpAddressLabel() & IPAddress
                End If
                If MACAddress.Length = 0 Then
                    sTemp = sTemp & StringTable.MacAddressEmptyText()
                Else
                    sTemp = sTemp & StringTable.MacAddressLabel() & MACAddress
                End If
                If UserAgent.Length = 0 Then
                    sTemp = sTemp & StringTable.UserAgentEmptyText()
                Else
                    If UserAgent.Contains(StringTable.CachedString698()) Then
                        sTemp = sTemp & StringTable.UserAgentQuotedLabel() & UserAgent & StringTable.CachedString498()
                    Else
                        sTemp = sTemp & StringTable.UserAgentLabel() & UserAgent
                    End If
                End If
                ' The remaining time is expiry minus now. It is negative once the entry has
                ' expired.
                sTemp = sTemp & StringTable.ExpiresLabel() & TimeSpanToFormattedSummayDescription(ExpiresDateTimeUTC.Subtract(Date.UtcNow))
                Return sTemp

            Catch ex As Exception
                hLog.LogNormal(StringTable.ToStringErrorText() & ex.Message & StringTable.CachedString59())
                ' Unlike the list methods, this rethrows after logging, so callers see the
                ' failure.
                Throw

            End Try
        End Function

    End Class

    ''' <summary>
    ''' This holds the background thread made by Start. Stop sets it back to Nothing.
    ''' </summary>
    Private RegistrationsThread As Thread = Nothing
    Private _RequestStop As Boolean = False
    Private RegistrationsList As New List(Of RegistrationClass)

    Public Sub New()
        MyBase.New()

    End Sub
    ''' <summary>
    ''' The worker reads this flag between sleeps. Setting it to True ends the loop after the
    ''' current pass.
    ''' </summary>
    Private Property RequestStop() As Boolean
        Get
            Return _RequestStop
        End Get
        Set(ByVal value As Boolean)
            _RequestStop = value
        End Set
    End Property
    Public Sub Start()
        Try
            RequestStop = False
            RegistrationsThread = New System.Threading.Thread(AddressOf RegistrationsRunProcess)
            Try
                RegistrationsThread.Name = StringTable.LazyString1677()
            Catch ex As Exception
            End Try
            Try
                ' The file is loaded before the thread starts, so the first expiry sweep already
                ' sees the loaded entries. A failed load is ignored here and the list stays as it
                ' was.
                ReadAllRegistrationsUsingLocks()
            Catch ex As Exception
            End Try
            RegistrationsThread.Start()
            ' Priority is set only after Start. If this throws, the thread is already running and
            ' the failure is just logged.
            RegistrationsThread.Priority = ThreadPriority.Normal
        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1678() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
    End Sub
    Public Sub [Stop]()
        Try
            ' Stop does nothing if Start never ran or Stop already ran.
            If RegistrationsThread Is Nothing Then Exit Sub
            hLog.LogDebug(StringTable.LazyString1679())
            RequestStop = True
            Try
                ' Waiting for Stopped keeps the final save below from running alongside a periodic
                ' save on the worker thread.
                While RegistrationsThread.ThreadState <> ThreadState.Stopped
                    Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try
            RegistrationsThread = Nothing
            Try
                ' This saves once more, so changes made since the last periodic save reach the
                ' file.
                SaveAllRegistrationsUsingLocks()
            Catch ex As Exception
            End Try
        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1680() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
    End Sub
    ''' <summary>
    ''' Method to removing conflicts by IP address.
    ''' </summary>
    ''' <param name="oItem"></param>
    ''' <remarks></remarks>
    Public Sub RemoveDuplicatesByIPAddress(oItem As RegistrationClass)
        Try
            If oItem Is Nothing Then Throw New ArgumentNullException(StringTable.LazyString1682())
            If oItem.IPAddress Is Nothing OrElse oItem.IPAddress.Length = 0 Then Throw New ArgumentException(StringTable.LazyString1518(), StringTable.LazyString1519())

            SyncLock RegistrationsList
                ' ToList copies the matches first, so the list can be changed while looping. Every
                ' entry with this IP goes, including oItem itself if it is in the list.
                For Each oITarget In (From oRegistration In RegistrationsList Where oRegistration.IPAddress = oItem.IPAddress Select oRegistration).ToList
                    RegistrationsList.Remove(oITarget)
                    hLog.LogDebug(StringTable.LazyString1683() & oItem.ToString & StringTable.CachedString59())
                Next
            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1684() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
    End Sub
    ''' <summary>
    ''' Method to add or update a Registration by phone number.
    ''' </summary>
    ''' <param name="oItem"></param>
    ''' <remarks></remarks>
    Public Sub AddOrUpdate(oItem As RegistrationClass, Optional bUpdateOtherRegistionsWithMatchingMAC As Boolean = False)
        Try
            ' Argument exceptions thrown here are caught by this method's own Catch and only
            ' logged; callers never see them. DisplayName and UserAgent are not checked, but they
            ' must not be Nothing, because Length, Trim and Replace are called on them.
            If oItem Is Nothing Then Throw New ArgumentNullException(StringTable.LazyString1682())
            If oItem.MACAddress Is Nothing OrElse oItem.MACAddress.Length = 0 Then Throw New ArgumentException(StringTable.CachedString360(), StringTable.LazyString1517())
            If oItem.PhoneNumber Is Nothing OrElse oItem.PhoneNumber.Length = 0 Then Throw New ArgumentException(StringTable.LazyString1518(), StringTable.LazyString1520())
            If oItem.IPAddress Is Nothing OrElse oItem.IPAddress.Length = 0 Then Throw New ArgumentException(StringTable.LazyString1518(), StringTable.LazyString1519())

            SyncLock RegistrationsList
                'Find the device with that phone number
                Dim oTarget As RegistrationClass = (From oRegistration In RegistrationsList Where oRegistration.PhoneNumber = oItem.PhoneNumber Select oRegistration).SingleOrDefault
                If oTarget IsNot Nothing Then
                    'Get all other matching MAC addresses and update them also.
                    If bUpdateOtherRegistionsWithMatchingMAC Then
                        ' This loop must run before the next line; once oTarget takes the new MAC,
                        ' the deferred query would match the new MAC instead of the old one. The
                        ' loop also covers oTarget itself.
                        For Each oITarget In (From oRegistration In RegistrationsList Where oRegistration.MACAddress = oTarget.MACAddress Select oRegistration)
                            oITarget.MACAddress = oItem.MACAddress.Trim
                        Next
                    End If

                    oTarget.MACAddress = oItem.MACAddress.Trim
                    ' An empty display name keeps the stored one. The other update methods always
                    ' overwrite it.
                    If oItem.DisplayName.Length > 0 Then oTarget.DisplayName = oItem.DisplayName.Trim
                    oTarget.IPAddress = oItem.IPAddress.Trim
                    oTarget.UserAgent = oItem.UserAgent.Replace(StringTable.LazyString1685(), StringTable.CachedString367()).Replace(StringTable.CachedString593(), StringTable.CachedString367()).Trim
                    oTarget.ExpiresDateTimeUTC = oItem.ExpiresDateTimeUTC
                    hLog.LogDebug(StringTable.LazyString1686() & oItem.ToString() & StringTable.CachedString59())

                Else
                    'Nothing to update, add new Registration.
                    RegistrationsList.Add(oItem)
                    hLog.LogDebug(StringTable.LazyString1687() & oItem.ToString() & StringTable.CachedString59())
                End If

            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1688() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())

        End Try
    End Sub
    ''' <summary>
    ''' Method to add or update a Registration by MAC address.
    ''' </summary>
    ''' <param name="oItem"></param>
    ''' <remarks></remarks>
    Public Sub AddOrUpdateByMACAddress(oItem As RegistrationClass)
        Try
            If oItem Is Nothing Then Throw New ArgumentNullException(StringTable.LazyString1682())
            If oItem.MACAddress Is Nothing OrElse oItem.MACAddress.Length = 0 Then Throw New ArgumentException(StringTable.CachedString360(), StringTable.LazyString1517())
            If oItem.PhoneNumber Is Nothing OrElse oItem.PhoneNumber.Length = 0 Then Throw New ArgumentException(StringTable.LazyString1518(), StringTable.LazyString1520())
            If oItem.IPAddress Is Nothing OrElse oItem.IPAddress.Length = 0 Then Throw New ArgumentException(StringTable.LazyString1518(), StringTable.LazyString1519())

            SyncLock RegistrationsList
                'Find the Registration with that MAC address.
                Dim oTarget As RegistrationClass = (From oRegistration In RegistrationsList Where oRegistration.MACAddress = oItem.MACAddress Select oRegistration).SingleOrDefault
                If oTarget IsNot Nothing Then
                    'Update Registration.
                    oTarget.MACAddress = oItem.MACAddress.Trim
                    oTarget.DisplayName = oItem.DisplayName.Trim
                    ' The phone number is copied as given, without Trim and without checking other
                    ' entries. If two entries end up with one number, the phone-number methods
                    ' that use SingleOrDefault throw for that number.
                    oTarget.PhoneNumber = oItem.PhoneNumber
                    oTarget.IPAddress = oItem.IPAddress.Trim
                    oTarget.UserAgent = oItem.UserAgent.Replace(StringTable.LazyString1685(), StringTable.CachedString367()).Replace(StringTable.CachedString593(), StringTable.CachedString367()).Trim
                    oTarget.ExpiresDateTimeUTC = oItem.ExpiresDateTimeUTC
                    hLog.LogDebug(StringTable.LazyString1686() & oItem.ToString() & StringTable.CachedString59())

                Else
                    'Nothing to update, add new Registration.
                    RegistrationsList.Add(oItem)
                    hLog.LogDebug(StringTable.LazyString1687() & oItem.ToString() & StringTable.CachedString59())

                End If

            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1688() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())

        End Try
    End Sub
    ''' <summary>
    ''' Method to update a Registration by phone number.
    ''' </summary>
    ''' <param name="oItem"></param>
    ''' <remarks></remarks>
    Public Function UpdateByPhoneNumber(oItem As RegistrationClass) As Boolean
        Try
            If oItem Is Nothing Then Throw New ArgumentNullException(StringTable.LazyString1682())
            If oItem.MACAddress Is Nothing OrElse oItem.MACAddress.Length = 0 Then Throw New ArgumentException(StringTable.CachedString360(), StringTable.LazyString1517())
            If oItem.PhoneNumber Is Nothing OrElse oItem.PhoneNumber.Length = 0 Then Throw New ArgumentException(StringTable.LazyString1518(), StringTable.LazyString1520())
            If oItem.IPAddress Is Nothing OrElse oItem.IPAddress.Length = 0 Then Throw New ArgumentException(StringTable.LazyString1518(), StringTable.LazyString1519())

            SyncLock RegistrationsList
                'Find the Registration with that phone number.
                Dim oTarget As RegistrationClass = (From oRegistration In RegistrationsList Where oRegistration.PhoneNumber = oItem.PhoneNumber Select oRegistration).SingleOrDefault
                If oTarget IsNot Nothing Then
                    'Update Registration.
                    oTarget.MACAddress = oItem.MACAddress.Trim
                    oTarget.DisplayName = oItem.DisplayName.Trim
                    oTarget.IPAddress = oItem.IPAddress.Trim
                    oTarget.UserAgent = oItem.UserAgent.Replace(StringTable.LazyString1685(), StringTable.CachedString367()).Replace(StringTable.CachedString593(), StringTable.CachedString367()).Trim
                    oTarget.ExpiresDateTimeUTC = oItem.ExpiresDateTimeUTC
                    hLog.LogDebug(StringTable.LazyString1689() & oItem.ToString() & StringTable.CachedString59())
                    ' True only when an entry with this phone number was updated. It is False on
                    ' no match and on any failure, validation included. The phone number itself is
                    ' the key and is never rewritten.
                    Return True

                End If

            End SyncLock
            Return False

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1690() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Method to update a Registration by MAC address.
    ''' </summary>
    ''' <param name="oItem"></param>
    ''' <remarks></remarks>
    Public Function UpdateByMACAddress(oItem As RegistrationClass) As Boolean
        Try
            If oItem Is Nothing Then Throw New ArgumentNullException(StringTable.LazyString1682())
            If oItem.MACAddress Is Nothing OrElse oItem.MACAddress.Length = 0 Then Throw New ArgumentException(StringTable.CachedString360(), StringTable.LazyString1517())
            If oItem.PhoneNumber Is Nothing OrElse oItem.PhoneNumber.Length = 0 Then Throw New ArgumentException(StringTable.LazyString1518(), StringTable.LazyString1520())
            If oItem.IPAddress Is Nothing OrElse oItem.IPAddress.Length = 0 Then Throw New ArgumentException(StringTable.LazyString1518(), StringTable.LazyString1519())

            SyncLock RegistrationsList
                'Find the Registration with that MAC address.
                Dim oTarget As RegistrationClass = (From oRegistration In RegistrationsList Where oRegistration.MACAddress = oItem.MACAddress Select oRegistration).SingleOrDefault
                If oTarget IsNot Nothing Then
                    'Update Registration.
                    oTarget.PhoneNumber = oItem.PhoneNumber
                    oTarget.DisplayName = oItem.DisplayName.Trim
                    oTarget.IPAddress = oItem.IPAddress.Trim
                    oTarget.UserAgent = oItem.UserAgent.Replace(StringTable.LazyString1685(), StringTable.CachedString367()).Replace(StringTable.CachedString593(), StringTable.CachedString367()).Trim
                    oTarget.ExpiresDateTimeUTC = oItem.ExpiresDateTimeUTC
                    hLog.LogDebug(StringTable.LazyString1689() & oItem.ToString() & StringTable.CachedString59())
                    Return True

                End If

            End SyncLock
            Return False

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1690() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Method to remove a Registration by it's MAC address.
    ''' </summary>
    ''' <param name="sMACAddress"></param>
    ''' <remarks></remarks>
    Public Sub RemoveByMACAddress(sMACAddress As String)
        Try
            If sMACAddress Is Nothing OrElse sMACAddress.Length = 0 Then Exit Sub

            SyncLock RegistrationsList
                ' Take(1) before SingleOrDefault means duplicates never throw here. Only the first
                ' match is removed.
                Dim oTarget As RegistrationClass = (From oRegistration In RegistrationsList Where oRegistration.MACAddress = sMACAddress Select oRegistration).Take(1).SingleOrDefault
                If oTarget IsNot Nothing Then
                    hLog.LogDebug(StringTable.LazyString1691() & oTarget.MACAddress & StringTable.CachedString59())
                    RegistrationsList.Remove(oTarget)
                Else
                    hLog.LogDebug(StringTable.LazyString1692() & sMACAddress & StringTable.CachedString59())
                End If

            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1693() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())

        End Try
    End Sub
    ''' <summary>
    ''' Method to remove a Registration by it's phone number.
    ''' </summary>
    ''' <param name="sPhoneNumber"></param>
    ''' <remarks></remarks>
    Public Sub RemoveByPhoneNumber(sPhoneNumber As String)
        Try
            If sPhoneNumber Is Nothing OrElse sPhoneNumber.Length = 0 Then Exit Sub

            SyncLock RegistrationsList
                ' Take(1) before SingleOrDefault means duplicates never throw here. Only the first
                ' match is removed.
                Dim oTarget As RegistrationClass = (From oRegistration In RegistrationsList Where oRegistration.PhoneNumber = sPhoneNumber Select oRegistration).Take(1).SingleOrDefault
                If oTarget IsNot Nothing Then
                    hLog.LogDebug(StringTable.LazyString1694() & oTarget.PhoneNumber & StringTable.CachedString59())
                    RegistrationsList.Remove(oTarget)
                Else
                    hLog.LogDebug(StringTable.LazyString1695() & sPhoneNumber & StringTable.CachedString59())
                End If

            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1696() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())

        End Try
    End Sub
    ''' <summary>
    ''' Method to list all Registrations.
    ''' </summary>
    ''' <returns>Registration</returns>
    ''' <remarks></remarks>
    Public Function CurrentList() As RegistrationClass()
        Try
            SyncLock RegistrationsList
                ' The array is new and sorted by phone number, but its elements are the stored
                ' entries.
                Return (From oRegistration In RegistrationsList Order By oRegistration.PhoneNumber Select oRegistration).ToArray
            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1697() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return New RegistrationClass() {}

        End Try
    End Function
    ''' <summary>
    ''' Method to lookup a Registration via it's IP address.
    ''' </summary>
    ''' <param name="sIPAddress"></param>
    ''' <returns>Registration</returns>
    ''' <remarks></remarks>
    Public Function LookupViaIPAddress(sIPAddress As String) As RegistrationClass
        Try
            If sIPAddress Is Nothing OrElse sIPAddress.Length = 0 Then Return Nothing

            SyncLock RegistrationsList
                ' This returns the stored entry, not a copy, so changing its properties changes
                ' the list's entry.
                Return (From oRegistration In RegistrationsList Where oRegistration.IPAddress = sIPAddress Select oRegistration).Take(1).SingleOrDefault
            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1698() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing

        End Try
    End Function
    ''' <summary>
    ''' Method to lookup a Registration via it's MAC address.
    ''' </summary>
    ''' <param name="sMACAddress"></param>
    ''' <returns>Registration</returns>
    ''' <remarks></remarks>
    Public Function LookupViaMACAddress(sMACAddress As String) As RegistrationClass
        Try
            SyncLock RegistrationsList
                ' There is no empty check, unlike the other lookups. VB string equality treats
                ' Nothing as empty, so Nothing or an empty value returns the first entry with an
                ' empty MAC.
                Return (From oRegistration In RegistrationsList Where oRegistration.MACAddress = sMACAddress Select oRegistration).Take(1).SingleOrDefault
            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1699() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing

        End Try
    End Function
    ''' <summary>
    ''' Method to lookup a Registration via it's phone number.
    ''' </summary>
    ''' <param name="sPhoneNumber"></param>
    ''' <returns>Registration</returns>
    ''' <remarks></remarks>
    Public Function LookupViaPhoneNumber(sPhoneNumber As String) As RegistrationClass
        Try
            If sPhoneNumber Is Nothing OrElse sPhoneNumber.Length = 0 Then Return Nothing

            SyncLock RegistrationsList
                Return (From oRegistration In RegistrationsList Where oRegistration.PhoneNumber = sPhoneNumber Select oRegistration).Take(1).SingleOrDefault
            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1700() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing

        End Try
    End Function
    ''' <summary>
    ''' Method to lookup a Registration by it's display name.
    ''' </summary>
    ''' <param name="sDisplayName"></param>
    ''' <returns>Registration</returns>
    ''' <remarks></remarks>
    Public Function LookupViaDisplayName(sDisplayName As String) As RegistrationClass
        Try
            If sDisplayName Is Nothing OrElse sDisplayName.Length = 0 Then Return Nothing

            SyncLock RegistrationsList
                Return (From oRegistration In RegistrationsList Where oRegistration.DisplayName = sDisplayName Select oRegistration).Take(1).SingleOrDefault
            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1701() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return Nothing

        End Try
    End Function
    ''' <summary>
    ''' Method to determine if the Registration Phone Number is in the list.
    ''' </summary>
    ''' <param name="sPhoneNumber"></param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function ContainsPhoneNumber(sPhoneNumber As String) As Boolean
        Try
            If sPhoneNumber Is Nothing OrElse sPhoneNumber.Length = 0 Then Return False

            SyncLock RegistrationsList
                Dim oTarget As RegistrationClass = (From oRegistration In RegistrationsList Where oRegistration.PhoneNumber = sPhoneNumber Select oRegistration).Take(1).SingleOrDefault
                If oTarget Is Nothing Then
                    Return False
                Else
                    Return True
                End If
            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1702() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Method to remove expired Registrations.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveExpiredRegistrationsUsingLocks()
        Try
            SyncLock RegistrationsList
                ' Exit Sub inside SyncLock releases the lock.
                If RegistrationsList.Count = 0 Then Exit Sub
                ' Removal happens in a second pass, because removing from the list while
                ' enumerating it would throw.
                Dim oTargets As New List(Of RegistrationClass)
                'Find all entries that has expired for removal.
                For Each oRegistration As RegistrationClass In RegistrationsList
                    ' An entry expires once its time is strictly before now. Now is read afresh
                    ' for each entry.
                    If oRegistration.ExpiresDateTimeUTC < Date.UtcNow Then
                        hLog.LogDebug(StringTable.CachedString182() & oRegistration.MACAddress & StringTable.LazyString1706() & oRegistration.ToString() & StringTable.LazyString1707())
                        oTargets.Add(oRegistration)
                    End If
                Next
                'Remove all entries that have expired.
                For Each oRegistration As RegistrationClass In oTargets
                    RegistrationsList.Remove(oRegistration)
                Next
            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1708() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())

        End Try
    End Sub
    ''' <summary>
    ''' Method to list current Registrations.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ListCurrentRegistrationsUsingLocks()
        Try
            hLog.LogDebug(StringTable.LazyString1709())
            For Each oTemp In (From oRegistration In CurrentList() Order By oRegistration.PhoneNumber Select oRegistration)
                hLog.LogDebug(oTemp.ToString() & StringTable.CachedString59())
            Next

            ' A count of 1 picks the singular message; any other count, zero included, picks the
            ' plural.
            If RegistrationsList.Count = 1 Then
                hLog.LogDebug(StringTable.LazyString1710() & RegistrationsList.Count.ToString(StringTable.GetString1255()) & StringTable.LazyString1711())
            Else
                hLog.LogDebug(StringTable.LazyString1710() & RegistrationsList.Count.ToString(StringTable.GetString1255()) & StringTable.LazyString1712())
            End If
            hLog.LogDebug(StringTable.LazyString1713())

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1714() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())

        End Try
    End Sub
    ''' <summary>
    ''' Method to save Registrations to disk.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveAllRegistrationsUsingLocks()
        Try
            Dim sTemp As String = String.Empty
            SyncLock RegistrationsList
                ' Serialization runs under the lock so a consistent snapshot is written. The file
                ' write below runs outside it, so disk time does not block other callers. Each
                ' save overwrites the whole file, ordered by phone number.
                sTemp = SerializeObjectToXML((From oRegistration In RegistrationsList Order By oRegistration.PhoneNumber Select oRegistration).ToArray)
            End SyncLock
            System.IO.File.WriteAllText(gApplicationPath & StringTable.LazyString1715(), sTemp, System.Text.Encoding.UTF8)
            If RegistrationsList.Count = 1 Then
                hLog.LogDebug(StringTable.LazyString1716() & RegistrationsList.Count.ToString(StringTable.GetString1255()) & StringTable.LazyString1711())
            Else
                hLog.LogDebug(StringTable.LazyString1716() & RegistrationsList.Count.ToString(StringTable.GetString1255()) & StringTable.LazyString1712())
            End If

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1717() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())

        End Try
    End Sub
    ''' <summary>
    ''' Method to read Registrations from disk.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadAllRegistrationsUsingLocks()
        Try
            ' With no file, the list is left as it is, which is empty on a fresh start.
            If Not File.Exists(gApplicationPath & StringTable.LazyString1715()) Then
                hLog.LogDebug(StringTable.LazyString1718())
                Exit Sub
            End If

            Dim sTemp As String = System.IO.File.ReadAllText(gApplicationPath & StringTable.LazyString1715())
            SyncLock RegistrationsList
                ' This replaces the whole list with the file's contents; entries added before the
                ' load are dropped. If deserialization throws, the assignment never happens and
                ' the old list stays.
                RegistrationsList = DeSerializeObjectFromXML(sTemp, RegistrationsList.GetType)

            End SyncLock

            If RegistrationsList.Count = 0 Then
                hLog.LogNormal(StringTable.LazyString1719())
            ElseIf RegistrationsList.Count = 1 Then
                hLog.LogNormal(StringTable.LazyString1720() & RegistrationsList.Count.ToString(StringTable.GetString1255()) & StringTable.LazyString1721())
            Else
                hLog.LogNormal(StringTable.LazyString1720() & RegistrationsList.Count.ToString(StringTable.GetString1255()) & StringTable.LazyString1722())
            End If

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1723() & ex.Message & StringTable.CachedString59())

        End Try
    End Sub
    ''' <summary>
    ''' Method to remove conflict MAC addresses.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub RemoveDuplicateMACAddresses()
        Try
            SyncLock RegistrationsList
                If RegistrationsList.Count = 0 Then Exit Sub

                'remove duplicate mac address where multiple devices sharing the same MAC address. Bug fix 10_29_2021
                Dim RegistrationsDups As List(Of RegistrationsClass.RegistrationClass) = RegistrationsList.OrderBy(Function(NL) NL.ExpiresDateTimeUTC).GroupBy(Function(NL) NL.MACAddress).Where(Function(GroupOf) GroupOf.Count() > 1).SelectMany(Function(GroupOf) GroupOf).ToList
                ' Return inside SyncLock releases the lock.
                If RegistrationsDups.Count = 0 Then Return

                ' Dictionary to hold the duplicates for each MAC address.
                Dim duplicatesDict As New Dictionary(Of String, List(Of RegistrationsClass.RegistrationClass))

                ' Populate the dictionary.
                For Each item In RegistrationsDups
                    If Not duplicatesDict.ContainsKey(item.MACAddress) Then
                        duplicatesDict.Add(item.MACAddress, New List(Of RegistrationsClass.RegistrationClass))
                    End If
                    duplicatesDict(item.MACAddress).Add(item)
                Next

                ' List to hold all items to be removed.
                Dim removeItems As New List(Of RegistrationsClass.RegistrationClass)

                ' Iterate over the dictionary to determine which items to remove. Bug fix 10_31_2021
                For Each key In duplicatesDict.Keys
                    Dim itemsForMAC = duplicatesDict(key)
                    ' Keep the latest item and remove all others.
                    Dim itemsToRemove = itemsForMAC.OrderByDescending(Function(item) item.ExpiresDateTimeUTC).Skip(1).ToList()
                    removeItems.AddRange(itemsToRemove)
                Next

                ' Remove the items.
                For Each item In removeItems
                    hLog.LogNormal(StringTable.LazyString1724() & item.ToString())
                    RegistrationsList.Remove(item)
                Next
            End SyncLock

        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1708() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())

        End Try
    End Sub

    ''' <summary>
    ''' Background process that expires, lists and saves the Registrations.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RegistrationsRunProcess()
        Dim dAllowCheckPeriodDateTime As Date = Date.MinValue
        Dim dListPeriodDateTime As Date = Date.MinValue
        ' The first save falls due a minute after start. Expiry and listing start immediately
        ' because their due times begin at Date.MinValue.
        Dim dSavePeriodDateTime As Date = Date.UtcNow.AddMinutes(1) 'Delay first save
        Try
            hLog.LogDebug(StringTable.LazyString1703())

            While RequestStop = False
                'Check every 10 seconds.
                If DateDiff(DateInterval.Second, Date.UtcNow, dAllowCheckPeriodDateTime) < 0 OrElse DateDiff(DateInterval.Second, Date.UtcNow, dAllowCheckPeriodDateTime) > 10 Then
                    RemoveExpiredRegistrationsUsingLocks()
                    dAllowCheckPeriodDateTime = Date.UtcNow.AddSeconds(10)
                End If

                'Check every 1 minutes.
                If DateDiff(DateInterval.Second, Date.UtcNow, dListPeriodDateTime) < 0 OrElse DateDiff(DateInterval.Minute, Date.UtcNow, dListPeriodDateTime) > 1 Then
                    ListCurrentRegistrationsUsingLocks()
                    dListPeriodDateTime = Date.UtcNow.AddMinutes(1)
                End If

                'Save period.
                If (DateDiff(DateInterval.Minute, Date.UtcNow, dSavePeriodDateTime) < 0 OrElse DateDiff(DateInterval.Minute, Date.UtcNow, dSavePeriodDateTime) > 10) Then
                    SaveAllRegistrationsUsingLocks()
                    dSavePeriodDateTime = Date.UtcNow.AddMinutes(1)
                End If

                '1 Second.
                For I As Integer = 1 To 10
                    If RequestStop Then Exit For
                    Thread.Sleep(100)
                Next
            End While

            hLog.LogDebug(StringTable.LazyString1704())
        Catch ex As Exception
            hLog.LogNormal(StringTable.LazyString1705() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
    End Sub


End Class
