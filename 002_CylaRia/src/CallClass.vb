Imports App.Text

''' <summary>
''' One call between two parties, as a signalling decoder or listener builds it. The parties' RTP is
''' collected by the packet processor; CompileRTP turns what was collected into audio, and at call
''' end the record and its audio go into the post-process queue.
''' </summary>
<Serializable()> Public Class CallClass

    Public Enum eSignallingProtocol
        SIP
        SIPREC
    End Enum

    Public Property Caller As CallPartyClass
    Public Property Destination As CallPartyClass
    Public Property CallID As String = String.Empty
    ''' <summary>
    ''' This recorder's own identifier of the call (the SIP To-tag of its answers and the record's id).
    ''' </summary>
    Public Property UniqueID As String = System.Guid.NewGuid.ToString("N")
    Public Property StartDateTimeUTC As Date = Date.UtcNow
    Public Property ConnectedDateTimeUTC As Date = Date.MinValue
    Public Property UsingRFC2833 As Boolean = False
    Public Property DiversionName As String = String.Empty
    Public Property DiversionPhonenumber As String = String.Empty
    Public Property DiversionReason As String = String.Empty
    Public Property SignallingProtocol As eSignallingProtocol = eSignallingProtocol.SIP
    Public Property TelephonyPlatform As String = String.Empty
    ''' <summary>
    ''' False for a call that is not to be kept (a duplicate leg, or a pause-resume call that has not
    ''' been asked to record): its record is not written at call end.
    ''' </summary>
    Public Property KeepRecording As Boolean = True
    Public Property RecordingEnabled As Boolean = CachedMySettingsModule.GetKeypadRecordDefaultEnabled()
    Public Property NetsapiensCccId As String = String.Empty
    Public Property CiscoRefCi As String = String.Empty

    Public Sub New()
        Caller = New CallPartyClass With {.Parent = Me}
        Destination = New CallPartyClass With {.Parent = Me}
    End Sub

    Public Sub ReverseCallerAndDestinationParties()
        Dim oParty As CallPartyClass = Caller
        Caller = Destination
        Destination = oParty
    End Sub

    ''' <summary>
    ''' Moves the RTP that each party has received so far into its completed audio
    ''' (RTPStreamCompleteList), and starts the party's stream again.
    ''' </summary>
    Public Sub CompileRTP()
        For Each oParty As CallPartyClass In {Caller, Destination}
            Dim oComplete As RTPStreamCompleteClass = oParty.mRTPStreamClass.BuildAudio()
            If oComplete.LengthMs > 0 Then oParty.RTPStreamCompleteList.Items.Add(oComplete)
            oParty.mRTPStreamClass.Clear()
        Next
    End Sub

    ''' <summary>
    ''' Writes each party's completed audio (one file per codec run, named after the record) and then
    ''' the call record into the post-process queue folder.
    ''' </summary>
    Friend Sub WriteToPostProcessQueue()
        Dim sFolder As String = Main.gApplicationPath & StringTable.LocalizedString2525()
        IO.Directory.CreateDirectory(sFolder)
        Dim sBaseFilename As String = IO.Path.Combine(sFolder, "CallRecord" & UniqueID)
        Dim oRecord As New ArchiveQueueUpload.CallRecordDocumentClass With {.CallID = UniqueID, .VoIPCallID = CallID, .StartDateTimeUTC = StartDateTimeUTC}
        oRecord.Diversion.Name = DiversionName
        oRecord.Diversion.PhoneNumber = DiversionPhonenumber
        oRecord.Diversion.Reason = DiversionReason
        Dim iLongestMs As Integer = 0
        For Each oPair In {New With {.Party = Caller, .Record = oRecord.Caller, .Label = "caller"}, New With {.Party = Destination, .Record = oRecord.Destination, .Label = "destination"}}
            Dim oParty As CallPartyClass = oPair.Party
            With oPair.Record
                .Name = oParty.Name
                .PhoneNumber = oParty.Phonenumber
                .MACAddress = oParty.MACAddress
                If oParty.RXAudioAddressPrimary IsNot Nothing Then .MediaEndpoint = oParty.RXAudioAddressPrimary & ":" & oParty.RXAudioAddressFirstEntryPort.ToString
                For Each oEvent As CallPartyClass.DTMFEventClass In oParty.DTMFEvents.OrderedEvents
                    .Keypresses.Add(New ArchiveQueueUpload.CallRecordDocumentClass.KeypressClass(oEvent.TimeMs, oEvent.Keypress))
                Next
                For Each oComplete As RTPStreamCompleteClass In oParty.RTPStreamCompleteList.Items
                    For Each oItem As RTPStreamCompleteItemClass In oComplete.Items
                        Dim sFilename As String = sBaseFilename & "-" & oPair.Label & "-" & (.AudioFilenames.Count + 1).ToString & "." & RTPAudioTypeToFileExtension(oItem.AudioType)
                        WriteBytesToFile(sFilename, oItem.Bytes)
                        .AudioFilenames.Add(sFilename)
                        If .Codec.Length = 0 Then .Codec = oItem.AudioType.ToString
                    Next
                Next
            End With
            iLongestMs = Math.Max(iLongestMs, oParty.RTPStreamCompleteList.LengthMs)
        Next
        oRecord.DurationSec = CInt(Math.Round(iLongestMs / 1000))
        oRecord.Save(sBaseFilename & ".xml")
        Main.hLog.LogNormal("Call " & CallID & " ended: " & oRecord.ToString & ", record " & sBaseFilename & ".xml.")
    End Sub

End Class
