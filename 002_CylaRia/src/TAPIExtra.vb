' Listens for connected telephone calls through TAPI and records, per extension, who called whom,
' so other code can look a call up by extension number. Start initializes the TAPI application,
' hooks the error and call-connected handlers and tries to open each line not already open. Stop
' shuts the session down only if Start reached its end. Application_CallConnected turns each
' connected call into a TAPIDeviceConnectedDetails keyed by the line's first address.
' GetTAPIDeviceConnectedDetails and RemoveCallFromTAPIDeviceConnectedDetails read and drop those
' entries, and all three lock the one shared dictionary for every access.
Imports Traysoft.AddTapi
Imports App.Text

Public Class TAPIListnerClass
    ''' <summary>
    ''' Holds one connected call: its direction, both parties' numbers and names, and the extension
    ''' it arrived on. Every string field starts as String.Empty, and Application_CallConnected
    ''' fills them from values already coalesced from Nothing, so entries it stores hold no Nothing
    ''' strings.
    ''' </summary>
    Public Class TAPIDeviceConnectedDetails
        ''' <summary>
        ''' Starts as 0 and keeps that value until Direction is set; Application_CallConnected
        ''' stores only objects set to Inbound or Outbound.
        ''' </summary>
        Private sDirection As TapiCallDirection = 0
        Private sCallerPhonenumber As String = String.Empty
        Private sCallerName As String = String.Empty

        Public Property Direction As TapiCallDirection
            Get
                Return sDirection
            End Get
            Set(value As TapiCallDirection)
                sDirection = value
            End Set
        End Property

        Public Property CallerPhonenumber As String
            Get
                Return sCallerPhonenumber
            End Get
            Set(value As String)
                sCallerPhonenumber = value
            End Set
        End Property

        Public Property CallerName As String
            Get
                Return sCallerName
            End Get
            Set(value As String)
                sCallerName = value
            End Set
        End Property

        Private sDestinationPhonenumber As String = String.Empty
        Private sDestinationName As String = String.Empty
        Private sExtensionNumber As String = String.Empty
        Public Property DestinationPhonenumber As String
            Get
                Return sDestinationPhonenumber
            End Get
            Set(value As String)
                sDestinationPhonenumber = value
            End Set
        End Property

        Public Property DestinationName As String
            Get
                Return sDestinationName
            End Get
            Set(value As String)
                sDestinationName = value
            End Set
        End Property

        Public Property ExtensionNumber As String
            Get
                Return sExtensionNumber
            End Get
            Set(value As String)
                sExtensionNumber = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds the latest call per extension number, keyed by the line's first address, with at most
    ''' one entry per key: a new connected call on the same extension replaces the old one. Every
    ''' read and write happens inside SyncLock on this same object.
    ''' </summary>
    Private sTAPIDeviceConnectedDetails As Dictionary(Of String, TAPIDeviceConnectedDetails) = New Dictionary(Of String, TAPIDeviceConnectedDetails)

    ''' <summary>
    ''' Starts stopped, so the Stop call at the top of the first Start does nothing.
    ''' </summary>
    Public Sub New()
        IsRunning = False
    End Sub
    ''' <summary>
    ''' Set True only at the end of a Start that found lines, and False by Stop; Stop uses it to
    ''' skip Shutdown when no session was started.
    ''' </summary>
    Private Property IsRunning As Boolean
        Get
            Return blnIsRunning
        End Get
        Set(value As Boolean)
            blnIsRunning = value
        End Set
    End Property

    Private blnIsRunning As Boolean
    ''' <summary>
    ''' Can be called more than once: it first stops any running session, and the handler rewiring
    ''' below keeps one subscription each. Any unexpected exception is logged and swallowed, and
    ''' IsRunning then stays False because it is set only as the last step.
    ''' </summary>
    Public Sub Start()
        Try

            ' ##### reset tapi for real
            Me.Stop()
            ' ##### acquire lines and set up notification
            '********* Must have to set TAPI Serial Number *****************************
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1302())
            ' The serial number is assigned before Initialize, as the comment above requires, so
            ' this order must stay.
            TapiApp.SerialNumber = StringTable.GetString1303()
            ' A failed Initialize is only logged; execution carries on, and the Lines check below
            ' stops Start when no lines are available.
            Try
                TapiApp.Initialize(StringTable.GetString1304())
                CylaRia.Main.hLog.LogNormal(StringTable.GetString1305())
            Catch ex As Exception
                CylaRia.Main.hLog.LogNormal(StringTable.GetString1306())
            End Try
            ' Removing before adding keeps one subscription per handler even when Start runs
            ' again; RemoveHandler for a handler that is not attached does nothing.
            RemoveHandler TapiApp.TapiError, AddressOf Here_TapiApp_TapiError
            RemoveHandler TapiApp.CallConnected, AddressOf Application_CallConnected
            AddHandler TapiApp.TapiError, AddressOf Here_TapiApp_TapiError
            AddHandler TapiApp.CallConnected, AddressOf Application_CallConnected

            ' With no lines the session is shut down at once and Start returns without setting
            ' IsRunning, so a later Stop will not call Shutdown again.
            If TapiApp.Lines Is Nothing OrElse TapiApp.Lines.Count = 0 Then
                CylaRia.Main.hLog.LogNormal(StringTable.GetString1307())
                Try
                    TapiApp.[Shutdown]()
                Catch
                End Try
                Return
            End If
            For Each line As TapiLine In TapiApp.Lines
                CylaRia.Main.hLog.LogNormal(StringTable.GetString1308() & line.FirstAddress() & StringTable.GetString1309() & line.ProviderInfo & StringTable.CachedString59())

                ' Only lines not yet open are touched, with RingsToAnswer set to 0 before Open. A
                ' line that fails to open is logged and skipped while the loop goes on, so
                ' IsRunning can end True with some lines closed.
                If (Not line.IsOpen) Then
                    Try
                        line.RingsToAnswer = 0
                        line.Open(True, Nothing)
                    Catch ex As Exception
                        CylaRia.Main.hLog.LogNormal(StringTable.GetString1310() + ex.Message + StringTable.CachedString59())
                    End Try

                End If
            Next
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1311())
            IsRunning = True
        Catch ex As Exception
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1312() + ex.Message + StringTable.CachedString58() + ex.StackTrace + StringTable.CachedString59())
        End Try
    End Sub

    ''' <summary>
    ''' Shuts the session down only when IsRunning is True. Any Shutdown exception is swallowed and
    ''' IsRunning is still cleared, so the next Start begins from the stopped state; stored calls
    ''' are left in the dictionary.
    ''' </summary>
    Public Sub [Stop]()
        Try

            If Not IsRunning Then Return
            Try
                CylaRia.Main.hLog.LogDebug(StringTable.GetString1313())
                TapiApp.[Shutdown]()
                CylaRia.Main.hLog.LogDebug(StringTable.GetString1314())
            Catch
            End Try
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1315())
            IsRunning = False

        Catch ex As Exception
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1316() + ex.Message + StringTable.CachedString58() + ex.StackTrace + StringTable.CachedString59())
        End Try
    End Sub

    ''' <summary>
    ''' Builds a TAPIDeviceConnectedDetails from the connected call and stores it under the line's
    ''' first address. Exceptions, including the one thrown for an unknown direction, are logged and
    ''' rethrown to the code raising the event.
    ''' </summary>
    Private Sub Application_CallConnected(sender As Object, e As TapiEventArgs)
        Dim oLine As TapiLine
        Dim sFirstExtenssionNumber As String

        Try
            CylaRia.Main.hLog.LogDebug(StringTable.GetString1318() & e.Line.Name & StringTable.CachedString566())
            ' ##### extract info
            oLine = e.Line

            sFirstExtenssionNumber = oLine.FirstAddress()
            ' A line with no first address gives no key to store under, so the call is ignored.
            If (String.IsNullOrEmpty(sFirstExtenssionNumber)) Then
                CylaRia.Main.hLog.LogDebug(StringTable.GetString1319())
                Return
            End If
            CylaRia.Main.hLog.LogDebug(StringTable.GetString1320() & sFirstExtenssionNumber & StringTable.CachedString59())

            ' Each caller and called field is coalesced from Nothing to empty, which keeps the
            ' ToLower below from failing and the stored strings non-null.
            Dim sCallerID = If(e.Call.CallerID, String.Empty)
            Dim sCallerIDName = If(e.Call.CallerIDName, String.Empty)
            Dim sCalledID = If(e.Call.CalledID, String.Empty)
            Dim sCalledIDName = If(e.Call.CalledIDName, String.Empty)
            Dim oTAPIDeviceConnectedDetails = New TAPIDeviceConnectedDetails
            Select Case e.Call.Direction
                Case TapiCallDirection.Inbound
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1321())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1322() & sCallerID & StringTable.CachedString59())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1323() & sCallerIDName & StringTable.CachedString59())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1324() & sCalledID & StringTable.CachedString59())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1325() & sCalledIDName & StringTable.CachedString59())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1326() & sFirstExtenssionNumber & StringTable.CachedString59())

                    oTAPIDeviceConnectedDetails = New TAPIDeviceConnectedDetails With {
                              .Direction = TapiCallDirection.Inbound,
                              .CallerPhonenumber = sCallerID,
                              .CallerName = sCallerIDName,
                              .DestinationPhonenumber = sCalledID,
                              .DestinationName = sCalledIDName,
                              .ExtensionNumber = sFirstExtenssionNumber
                             }
                    ' The caller number is lowered and compared with the listed table strings; on
                    ' a match only the stored number is replaced with empty while the caller name
                    ' stays. When that happens, GetTAPIDeviceConnectedDetails later returns an
                    ' empty CallerPhonenumber for this extension.
                    Dim sCheckCallerPhonenumber = oTAPIDeviceConnectedDetails.CallerPhonenumber.ToLower
                    Select Case sCheckCallerPhonenumber
                        Case StringTable.GetString1327(), StringTable.GetString1328(), StringTable.GetString1329(), StringTable.GetString1330(), StringTable.CachedString760(), StringTable.GetString1331(), StringTable.GetString1332(), StringTable.GetString1333(), StringTable.GetString1334(), StringTable.GetString1335()
                            oTAPIDeviceConnectedDetails.CallerPhonenumber = String.Empty
                    End Select
                ' Outbound fills the same fields from the same values; no caller number is cleared
                ' on this path.
                Case TapiCallDirection.Outbound
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1336())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1322() & sCallerID & StringTable.CachedString59())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1323() & sCallerIDName & StringTable.CachedString59())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1337() & sFirstExtenssionNumber & StringTable.CachedString59())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1324() & sCalledID & StringTable.CachedString59())
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1325() & sCalledIDName & StringTable.CachedString59())
                    oTAPIDeviceConnectedDetails = New TAPIDeviceConnectedDetails With {
                              .Direction = TapiCallDirection.Outbound,
                              .CallerPhonenumber = sCallerID,
                              .CallerName = sCallerIDName,
                              .DestinationPhonenumber = sCalledID,
                              .DestinationName = sCalledIDName,
                              .ExtensionNumber = sFirstExtenssionNumber
                             }
                ' Any other direction throws, which the Catch below logs and rethrows, so nothing
                ' is stored for that call.
                Case Else
                    Throw New Exception(StringTable.GetString1338())
            End Select

            SyncLock sTAPIDeviceConnectedDetails

                ' A new extension is added and a known one overwritten, so only the most recent
                ' connected call per extension is kept.
                If Not sTAPIDeviceConnectedDetails.ContainsKey(sFirstExtenssionNumber) Then
                    sTAPIDeviceConnectedDetails.Add(sFirstExtenssionNumber, oTAPIDeviceConnectedDetails)
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1339() & sFirstExtenssionNumber & StringTable.GetString1340())
                Else
                    sTAPIDeviceConnectedDetails(sFirstExtenssionNumber) = oTAPIDeviceConnectedDetails
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1341() & sFirstExtenssionNumber & StringTable.GetString1342())
                End If

            End SyncLock

        Catch ex As Exception
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1343() + ex.Message + StringTable.CachedString58() + ex.StackTrace + StringTable.CachedString59())
            ' something going wrong..
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Logs TAPI errors, naming the line when the event carries one; an exception raised while
    ''' logging is rethrown to the event raiser.
    ''' </summary>
    Private Sub Here_TapiApp_TapiError(sender As Object, e As TapiErrorEventArgs)
        Try
            If e.Line IsNot Nothing Then
                CylaRia.Main.hLog.LogNormal(StringTable.GetString1344() & e.Line.Name & StringTable.GetString1345() & e.Message & StringTable.CachedString59())
            Else
                CylaRia.Main.hLog.LogNormal(StringTable.GetString1346() & e.Message & StringTable.CachedString59())
            End If

        Catch ex As Exception
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1347() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            ' something going wrong..
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored object itself, not a copy, or Nothing when the extension has no entry. A
    ''' Nothing key makes Dictionary.ContainsKey throw ArgumentNullException, which is logged and
    ''' rethrown.
    ''' </summary>
    Public Function GetTAPIDeviceConnectedDetails(sExtensionNumber As String) As TAPIDeviceConnectedDetails
        Try
            SyncLock sTAPIDeviceConnectedDetails
                If sTAPIDeviceConnectedDetails.ContainsKey(sExtensionNumber) Then
                    Return sTAPIDeviceConnectedDetails(sExtensionNumber)
                End If
            End SyncLock
            Return Nothing
        Catch ex As Exception
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1348() + ex.Message + StringTable.CachedString58() + ex.StackTrace + StringTable.CachedString59())
            ' something going wrong..
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Null or empty input is logged and ignored, and an unknown extension is left alone. After
    ''' removal, GetTAPIDeviceConnectedDetails returns Nothing for that key until the next connected
    ''' call on it.
    ''' </summary>
    Public Sub RemoveCallFromTAPIDeviceConnectedDetails(sExtensionNumber As String)
        Try
            If String.IsNullOrEmpty(sExtensionNumber) Then
                CylaRia.Main.hLog.LogDebug(StringTable.GetString1349())
                Return
            End If
            CylaRia.Main.hLog.LogDebug(StringTable.GetString1350() & sExtensionNumber & StringTable.CachedString59())
            SyncLock sTAPIDeviceConnectedDetails
                If sTAPIDeviceConnectedDetails.ContainsKey(sExtensionNumber) Then
                    sTAPIDeviceConnectedDetails.Remove(sExtensionNumber)
                    CylaRia.Main.hLog.LogDebug(StringTable.GetString1351() + sExtensionNumber + StringTable.GetString1352())
                End If
            End SyncLock
        Catch ex As Exception
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1353() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            ' something going wrong..
            Throw
        End Try
    End Sub

End Class


''' <summary>
''' Holds TapiLine helpers used above to derive the key for each line.
''' </summary>
Public Module TAPIExtensions

    '''<summary>
    ''' Returns the first address of the given line.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function [FirstAddress](ByVal oLine As TapiLine) As String

        Try

            ' As an extension method it can be reached with a Nothing line, which yields empty;
            ' callers such as Application_CallConnected treat an empty result as a line without an
            ' extension.
            If (oLine Is Nothing) Then
                Return String.Empty
            End If

            If (oLine.Addresses Is Nothing OrElse oLine.Addresses.Count = 0) Then
                Return String.Empty
            End If

            ' Only the first address is used, so on a line with several addresses the others never
            ' become dictionary keys.
            Return oLine.Addresses(0).Address

        Catch ex As Exception
            CylaRia.Main.hLog.LogNormal(StringTable.GetString1354() + ex.Message + StringTable.CachedString59())
            ' something going wrong..
            Throw
        End Try

    End Function

End Module
