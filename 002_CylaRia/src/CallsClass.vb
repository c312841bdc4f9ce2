''' <summary>
''' The calls of one capture adapter. Removing a call ends it: its RTP is compiled and, unless the
''' call is not to be kept, its record and audio are written into the post-process queue.
''' </summary>
Public Class CallsClass

    Private mCalls As New List(Of CallClass)
    Private mCompletedToday As Long = 0
    Private mCompletedDate As Date = Date.Today

    Public Sub Add(oCall As CallClass)
        SyncLock mCalls
            mCalls.Add(oCall)
        End SyncLock
    End Sub

    Private Function FirstCall(fMatch As Func(Of CallClass, Boolean)) As CallClass
        SyncLock mCalls
            Return mCalls.FirstOrDefault(fMatch)
        End SyncLock
    End Function

    Public Function GetCallByID(sCallID As String) As CallClass
        Return FirstCall(Function(c) c.CallID = sCallID)
    End Function

    Public Function GetCallByCiscoRefCi(sCiscoRefCi As String) As CallClass
        Return FirstCall(Function(c) c.CiscoRefCi.Length > 0 AndAlso c.CiscoRefCi = sCiscoRefCi)
    End Function

    Public Function GetCallByNetsapiensCccId(sNetsapiensCccId As String) As CallClass
        Return FirstCall(Function(c) c.NetsapiensCccId.Length > 0 AndAlso c.NetsapiensCccId = sNetsapiensCccId)
    End Function

    ''' <summary>
    ''' A party with this very number, else one whose number matches it through the number templates.
    ''' </summary>
    Public Function FindCallPartyByPhoneNumber(sPhonenumber As String) As CallPartyClass
        SyncLock mCalls
            For Each bViaTemplates As Boolean In {False, True}
                For Each oCall As CallClass In mCalls
                    For Each oParty As CallPartyClass In {oCall.Caller, oCall.Destination}
                        If If(bViaTemplates, PhoneNumberMatchineUtilitiesModule.PhonenumbersMatchViaTemplates(oParty.Phonenumber, sPhonenumber), oParty.Phonenumber = sPhonenumber) Then Return oParty
                    Next
                Next
            Next
        End SyncLock
        Return Nothing
    End Function

    ''' <summary>
    ''' The party whose receive audio address is this address and port: the party that the RTP sent
    ''' there belongs to.
    ''' </summary>
    Public Function FindCallPartyByRXAudioAddress(sAddress As String, iPort As Integer) As CallPartyClass
        SyncLock mCalls
            For Each oCall As CallClass In mCalls
                If oCall.Caller.MatchesRXAudioAddress(sAddress, iPort) Then Return oCall.Caller
                If oCall.Destination.MatchesRXAudioAddress(sAddress, iPort) Then Return oCall.Destination
            Next
        End SyncLock
        Return Nothing
    End Function

    Public Sub RemoveByCallID(sCallID As String)
        Dim oCall As CallClass = GetCallByID(sCallID)
        If oCall IsNot Nothing Then EndCall(oCall)
    End Sub

    ''' <summary>
    ''' Ends the calls whose parties have both shown no activity (RTP or signalling) since dtBeforeUTC.
    ''' </summary>
    Public Sub RemoveInactive(dtBeforeUTC As Date)
        Dim aCalls() As CallClass
        SyncLock mCalls
            aCalls = mCalls.Where(Function(c) c.Caller.LastActivityUTC < dtBeforeUTC AndAlso c.Destination.LastActivityUTC < dtBeforeUTC).ToArray
        End SyncLock
        For Each oCall As CallClass In aCalls
            Main.hLog.LogNormal("Call " & oCall.CallID & ": no media or signalling since " & dtBeforeUTC.ToString("u") & ", ending it.")
            EndCall(oCall)
        Next
    End Sub

    Public Sub RemoveAll()
        Dim aCalls() As CallClass
        SyncLock mCalls
            aCalls = mCalls.ToArray
        End SyncLock
        For Each oCall As CallClass In aCalls
            EndCall(oCall)
        Next
    End Sub

    Private Sub EndCall(oCall As CallClass)
        SyncLock mCalls
            If Not mCalls.Remove(oCall) Then Exit Sub
            If mCompletedDate <> Date.Today Then mCompletedDate = Date.Today : mCompletedToday = 0
            mCompletedToday += 1
        End SyncLock
        Try
            oCall.CompileRTP()
            If oCall.KeepRecording AndAlso oCall.RecordingEnabled Then oCall.WriteToPostProcessQueue()
        Catch ex As Exception
            Main.hLog.LogException("Call " & oCall.CallID & ": writing the call record failed: " & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Calls ended today, with the calls in progress when IncludeIncompleteCallsInTotal is set.
    ''' </summary>
    Public ReadOnly Property TotalToday As Long
        Get
            SyncLock mCalls
                Dim lTotal As Long = If(mCompletedDate = Date.Today, mCompletedToday, 0)
                If My.Settings.IncludeIncompleteCallsInTotal Then lTotal += mCalls.Count
                Return lTotal
            End SyncLock
        End Get
    End Property

    Public ReadOnly Property InProgress As Long
        Get
            SyncLock mCalls
                Return mCalls.Count
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' The calls whose caller receives on one of SourceMediaPoints and whose destination receives on
    ''' one of DestinationMediaPoints.
    ''' </summary>
    Public ReadOnly Property CallsUsingMediaEndpoints(SourceMediaPoints() As KeyValuePair(Of String, Integer), DestinationMediaPoints() As KeyValuePair(Of String, Integer)) As Long
        Get
            SyncLock mCalls
                Return mCalls.LongCount(Function(c) c.Caller.RXAudioAddressContains(SourceMediaPoints) AndAlso c.Destination.RXAudioAddressContains(DestinationMediaPoints))
            End SyncLock
        End Get
    End Property

End Class
