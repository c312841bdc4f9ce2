Imports System.IO
Imports App.Text
Imports Newtonsoft.Json.Linq
Imports Xunit

''' <summary>
''' The service against the vendor API's stand-in (stubs/PelvoLioApi) on loopback, with the
''' upload account set: calls written into the post-process queue as a call model writes them.
''' </summary>
Public MustInherit Class ApiTestBase
    Inherits ServiceTestBase

    Protected Const Domain As String = "example.test", Username As String = "recorder", Password As String = "secret"
    Protected Shared ReadOnly ApiData As String = Path.Combine(Path.GetTempPath(), "CylaRiaApiTests-" & System.Guid.NewGuid.ToString("N"))
    Private Shared oApi As PelvoLioApi.ApiServer = Nothing
    Protected Shared ReadOnly AppFolder As String = Path.GetDirectoryName(GetType(Main_Service).Assembly.Location) & Path.DirectorySeparatorChar
    Protected Shared ReadOnly ArchiveFolder As String = Path.Combine(Path.GetTempPath(), "CylaRiaArchiveTests-" & System.Guid.NewGuid.ToString("N"))

    Protected Sub New()
        ' The connection limit that WebHelper sets, also when an earlier request (the handset monitor's, or
        ' the tests' own) opened the API host's connections with the default of 2, which the long poll for
        ' tasks of a stopped service may still hold.
        Net.ServicePointManager.FindServicePoint(New Uri(PelvoLioConnection.API_BASE_URI)).ConnectionLimit = Environment.ProcessorCount * 16
        If oApi Is Nothing Then
            Dim oServer As New PelvoLioApi.ApiServer(ApiData)
            oServer.AddAccount(Username & "@" & Domain, Password)
            oServer.Start()
            oApi = oServer
        End If
        Settings.UploadDomainName = Domain
        Settings.UploadUsername = Username
        Settings.UploadPassword = Password
        Settings.ArchiveLocalPath = ArchiveFolder
        For Each sFolder In {PostProcessQueue, UploadQueue, AppFolder & "Archives", ArchiveFolder, ResultsFolder, AppFolder & StringTable.LazyString1525()}
            If Directory.Exists(sFolder) Then Directory.Delete(sFolder, True)
        Next
        For Each sAside As String In Directory.GetFiles(AppFolder, StringTable.GetString2534() & "*")
            File.Delete(sAside)
        Next
        Directory.CreateDirectory(ArchiveFolder)
        Chilkat.Zip.AcceptUnlockForTests(False)
        File.Delete(AppFolder & "enabled.handsets")
        ' The service reads the archive path through a 5 s cache.
        WaitFor(Function() GetArchiveLocalPath() = ArchiveFolder, 6)
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        File.Delete(AppFolder & "enabled.handsets")
    End Sub

    Protected Shared ReadOnly Property PostProcessQueue As String = AppFolder & StringTable.LocalizedString2525()
    Protected Shared ReadOnly Property UploadQueue As String = AppFolder & StringTable.LocalizedString2330()
    Protected Shared ReadOnly Property ResultsFolder As String = AppFolder & "Requests\Request Results\"

    ''' <summary>What the stand-in keeps for the account: a call's record, or a stored document.</summary>
    Protected Shared Function StoredCall(sCallID As String) As String
        Return Path.Combine(ApiData, Username & "@" & Domain, "calls", sCallID & ".json")
    End Function

    Protected Shared Function StoredDocument(sPath As String) As String
        Return Path.Combine(ApiData, Username & "@" & Domain, "documents", sPath.Replace("/", "_"))
    End Function

    ''' <summary>Gives the stand-in a document, as the vendor's own side would.</summary>
    Protected Shared Sub GiveApi(sMethod As String, sPath As String, sJson As String)
        Dim oClient As New Net.WebClient
        oClient.Credentials = Nothing
        oClient.Headers("Authorization") = "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Username & "@" & Domain & ":" & Password))
        If sMethod = "GET" Then oClient.DownloadString(PelvoLioConnection.API_BASE_URI & sPath) Else oClient.UploadString(PelvoLioConnection.API_BASE_URI & sPath, sMethod, sJson)
    End Sub

    ''' <summary>
    ''' A finished two-party call as a call model leaves it in the post-process queue: the record and one
    ''' audio file per party, here 8 kHz 16-bit WAVs that the converter hands to ffmpeg as they are
    ''' (its ".srtnosectnr" input; G.711 input stops at the hidden WAV tags, README). The caller
    ''' presses the given digits in band.
    ''' </summary>
    Protected Shared Sub WriteFinishedCall(sCallID As String, sCallerDigits As String)
        Directory.CreateDirectory(PostProcessQueue)
        Dim oRecord As New CallRecordDocumentClass With {.CallID = sCallID, .StartDateTimeUTC = New Date(2026, 12, 15, 9, 30, 0, DateTimeKind.Utc), .DurationSec = 2}
        oRecord.Caller.PhoneNumber = "201" : oRecord.Caller.AudioFilenames.Add(sCallID & ".caller.srtnosectnr")
        oRecord.Destination.PhoneNumber = "5550100" : oRecord.Destination.AudioFilenames.Add(sCallID & ".destination.srtnosectnr")
        File.WriteAllBytes(Path.Combine(PostProcessQueue, sCallID & ".caller.srtnosectnr"), Wav(Tones(sCallerDigits, 440)))
        File.WriteAllBytes(Path.Combine(PostProcessQueue, sCallID & ".destination.srtnosectnr"), Wav(Tones("", 660)))
        oRecord.Save(Path.Combine(PostProcessQueue, StringTable.CachedString67()))
    End Sub

    ''' <summary>2 s at 8 kHz: a quiet tone, with a 100 ms DTMF tone per digit from 0.5 s on, 200 ms apart.</summary>
    Private Shared Function Tones(sDigits As String, dFrequency As Double) As Short()
        Dim oSamples(15999) As Short
        For i As Integer = 0 To oSamples.Length - 1
            oSamples(i) = CShort(2000 * Math.Sin(2 * Math.PI * dFrequency * i / 8000))
        Next
        For d As Integer = 0 To sDigits.Length - 1
            Dim iKey As Integer = "123456789*0#".IndexOf(sDigits(d))
            Dim dLow As Double = {697, 770, 852, 941}(iKey \ 3), dHigh As Double = {1209, 1336, 1477}(iKey Mod 3)
            For i As Integer = 4000 + d * 2400 To 4000 + d * 2400 + 2399
                oSamples(i) = If(i < 4800 + d * 2400, CShort(8000 * Math.Sin(2 * Math.PI * dLow * i / 8000) + 8000 * Math.Sin(2 * Math.PI * dHigh * i / 8000)), 0S)
            Next
        Next
        Return oSamples
    End Function

    Protected Shared Function Wav(oSamples As Short()) As Byte()
        Using oStream As New MemoryStream, oWriter As New BinaryWriter(oStream)
            oWriter.Write(Text.Encoding.ASCII.GetBytes("RIFF")) : oWriter.Write(36 + oSamples.Length * 2)
            oWriter.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt ")) : oWriter.Write(16) : oWriter.Write(1S) : oWriter.Write(1S)
            oWriter.Write(8000) : oWriter.Write(16000) : oWriter.Write(2S) : oWriter.Write(16S)
            oWriter.Write(Text.Encoding.ASCII.GetBytes("data")) : oWriter.Write(oSamples.Length * 2)
            For Each iSample As Short In oSamples : oWriter.Write(iSample) : Next
            Return oStream.ToArray()
        End Using
    End Function

    ''' <summary>A processed call as the post-processor leaves it in the upload queue: the record and its encrypted audio.</summary>
    Protected Shared Function WriteProcessedCall(sCallID As String) As Byte()
        Directory.CreateDirectory(UploadQueue)
        Dim bAudio As Byte() = Text.Encoding.ASCII.GetBytes("ID3 audio of " & sCallID)
        File.WriteAllBytes(Path.Combine(UploadQueue, sCallID & ".plain"), bAudio)
        EncryptionUtilitiesModule.EncryptFile(Path.Combine(UploadQueue, sCallID & ".plain"), Path.Combine(UploadQueue, sCallID & ".mp3"))
        File.Delete(Path.Combine(UploadQueue, sCallID & ".plain"))
        Dim oRecord As New CallRecordDocumentClass With {.CallID = sCallID, .StartDateTimeUTC = New Date(2026, 12, 15, 9, 30, 0, DateTimeKind.Utc), .DurationSec = 2, .ProcessedAudioFilename = sCallID & ".mp3"}
        oRecord.Caller.PhoneNumber = "201" : oRecord.Caller.Name = "Alice"
        oRecord.Destination.PhoneNumber = "5550100"
        oRecord.Caller.Keypresses.Add(New CallRecordDocumentClass.KeypressClass(1500, "5"))
        oRecord.Save(Path.Combine(UploadQueue, StringTable.CachedString67()))
        Return bAudio
    End Function
End Class

Public Class UploadTests
    Inherits ApiTestBase

    <Fact>
    Public Sub FinishedCallIsPostProcessedAndStoredByTheServer()
        WriteFinishedCall("call-0", "5")
        Service.StartService()

        Assert.True(WaitFor(Function() File.Exists(StoredCall("call-0")), 30), "the call is processed and uploaded")
        Dim oStored As JObject = JObject.Parse(File.ReadAllText(StoredCall("call-0")))
        Assert.Equal("5", CStr(oStored("caller")("Keypresses")(0)("Key")))
        ' The digit's tone starts 0.5 s into the audio; the detector reads 800-byte (50 ms) blocks.
        Assert.InRange(CLng(oStored("caller")("Keypresses")(0)("TimeMs")), 450L, 550L)
        Assert.EndsWith(".mp3", CStr(oStored("audiofilename")))
        Dim bAudio As Byte() = File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(StoredCall("call-0")), "call-0-" & CStr(oStored("audiofilename"))))
        Assert.Equal("ID3", Text.Encoding.ASCII.GetString(bAudio, 0, 3))
        Assert.Empty(Directory.GetFiles(PostProcessQueue))
    End Sub

    <Fact>
    Public Sub ProcessedCallIsUploadedThenQueuedForTheLocalArchive()
        Service.StartService()
        Dim bAudio As Byte() = WriteProcessedCall("call-1")
        oUploadMonitor.NewRecords = True

        Assert.True(WaitFor(Function() Directory.Exists(AppFolder & "Archives") AndAlso Directory.GetFiles(AppFolder & "Archives", "CallRecord*.xml").Length = 1, 15), "the uploaded record goes to the archive queue")
        Dim oStored As JObject = JObject.Parse(File.ReadAllText(StoredCall("call-1")))
        Assert.Equal("201", CStr(oStored("caller")("PhoneNumber")))
        Assert.Equal("5", CStr(oStored("caller")("Keypresses")(0)("Key")))
        Assert.Equal(bAudio, File.ReadAllBytes(Path.Combine(Path.GetDirectoryName(StoredCall("call-1")), "call-1-call-1.mp3")))
        Assert.Empty(Directory.GetFiles(UploadQueue))

        Dim oArchived As New CallRecordDocumentClass
        oArchived.Load(Directory.GetFiles(AppFolder & "Archives", "CallRecord*.xml")(0))
        Assert.Equal(bAudio, EncryptionUtilitiesModule.DecryptFile(Path.Combine(AppFolder & "Archives", oArchived.ProcessedAudioFilename)))
    End Sub

    <Fact>
    Public Sub CallTheServerAlreadyHoldsIsDeleted()
        Service.StartService()
        WriteProcessedCall("call-2")
        oUploadMonitor.NewRecords = True
        Assert.True(WaitFor(Function() Directory.Exists(AppFolder & "Archives") AndAlso Directory.GetFiles(AppFolder & "Archives", "CallRecord*.xml").Length = 1, 15))

        WriteProcessedCall("call-2")
        oUploadMonitor.mForceupload = True
        Assert.True(WaitFor(Function() Directory.GetFiles(UploadQueue).Length = 0, 15), "not stored in the account: deleted")
        Assert.Single(Directory.GetFiles(AppFolder & "Archives", "CallRecord*.xml"))
    End Sub

    <Fact>
    Public Sub OutsideTheUploadWindowTheCallWaitsAndCountsAsPending()
        Settings.UploadTimeStart = Date.Now.AddHours(2).ToString("HH:mm:ss")
        Settings.UploadTimeStop = Date.Now.AddHours(3).ToString("HH:mm:ss")
        Service.StartService()
        WriteProcessedCall("call-3")
        oUploadMonitor.NewRecords = True

        Assert.True(WaitFor(Function() oUploadMonitor.UploadsPending = 1, 15), "the processed call counts as pending")
        Threading.Thread.Sleep(1000)
        Assert.False(File.Exists(StoredCall("call-3")))
        Assert.Single(Directory.GetFiles(UploadQueue, StringTable.CachedString67()))
    End Sub

    <Fact>
    Public Sub WrongCredentialsRaiseTheUploadAlarmAndKeepTheCall()
        Settings.UploadPassword = "wrong"
        Service.StartService()
        WriteProcessedCall("call-4")
        oUploadMonitor.NewRecords = True

        Assert.True(WaitFor(Function() gAlarms.GetHighestPriorityActive() IsNot Nothing AndAlso gAlarms.GetHighestPriorityActive().Name = StringTable.UploadAlarmKey(), 15))
        Assert.Contains("401", gAlarms.GetHighestPriorityActive().Description)
        Assert.Single(Directory.GetFiles(UploadQueue, StringTable.CachedString67()))
        Assert.False(File.Exists(StoredCall("call-4")))
    End Sub
End Class

Public Class ServerTests
    Inherits ApiTestBase

    <Fact>
    Public Sub HandsetListFromTheServerFillsEnabledHandsetsAndItsFile()
        GiveApi("PUT", "/handsets", "[{""m_enabledhandset"":[""201"",""202""]},{""m_enabledhandset"":[""203""]}]")
        Service.StartService()

        Assert.True(WaitFor(Function() gEnabledHandset.Count = 3 AndAlso File.Exists(AppFolder & "enabled.handsets"), 15))
        Assert.Equal({"201", "202", "203"}, File.ReadAllText(AppFolder & "enabled.handsets").Split(","c).OrderBy(Function(s) s).ToArray())
    End Sub

    <Fact>
    Public Sub PingSendsThePhoneRegistrationsWhenTheyChange()
        Service.StartService()
        oRegistrations.AddOrUpdate(New RegistrationsClass.RegistrationClass("00:11:22:33:44:55", "127.0.0.2", "Alice", "201", "UA", Date.UtcNow.AddHours(1)))
        oUploadMonitor.mForcePing = True

        Dim sNode As String = StoredDocument("recordingnodes/" & gMachineSid)
        Assert.True(WaitFor(Function() File.Exists(sNode) AndAlso File.ReadAllText(sNode).Contains("00:11:22:33:44:55"), 10))
    End Sub

    <Fact>
    Public Sub TaskFromTheServerRunsAndItsFilesAreUploaded()
        Service.StartService()
        Dim sNode As String = "/recordingnodes/" & gMachineSid
        ' The service leaves a request that it gives up on at its stop open, so a poll of the service of an
        ' earlier test can still be waiting at the stand-in: a poll of the test's own answers it, and only
        ' this service's poll can take the task.
        GiveApi("GET", sNode & "/tasks?wait=0", Nothing)
        GiveApi("POST", sNode & "/tasks", "{""type"":""logs""}")

        Dim sTaskFolder As String = Path.Combine(ApiData, Username & "@" & Domain, "documents")
        Assert.True(WaitFor(Function() Directory.Exists(sTaskFolder) AndAlso Directory.GetFiles(sTaskFolder, "recordingnodes_*_tasks_*_files_*Service.txt").Length = 1, 20), "the service log is uploaded for the task")
        Assert.True(WaitFor(Function() Directory.GetFiles(ResultsFolder).Length = 0), "the result and its copies are removed once uploaded")
    End Sub
End Class

Public Class ArchiveTests
    Inherits ApiTestBase

    ''' <summary>An uploaded call as the upload monitor leaves it in the archive queue: record and audio.</summary>
    Private Sub QueueUploadedCall()
        Directory.CreateDirectory(AppFolder & "Archives")
        Dim oRecord As New CallRecordDocumentClass With {.CallID = "call-5", .StartDateTimeUTC = New Date(2026, 12, 15, 12, 0, 0, DateTimeKind.Local).ToUniversalTime(), .DurationSec = 42, .ProcessedAudioFilename = "call-5.mp3"}
        oRecord.Caller.PhoneNumber = "201"
        File.WriteAllBytes(Path.Combine(AppFolder & "Archives", "call-5.mp3"), New Byte(999) {})
        oRecord.Save(Path.Combine(AppFolder & "Archives", "CallRecord5.xml"))
        Service.StartService()
    End Sub

    <Fact>
    Public Sub UploadedCallGoesIntoTheMonthArchiveWithIndexAndLog()
        Chilkat.Zip.AcceptUnlockForTests(True)
        QueueUploadedCall()

        Dim sMonth As String = Path.Combine(ArchiveFolder, Date.Now.Year.ToString("0000") & "-" & FirstLetterCapital(Date.Now.ToString("Y").ToLower))
        Assert.True(WaitFor(Function() Directory.GetFiles(AppFolder & "Archives").Length = 0, 15), "the archive monitor takes the record")
        Using oZip = IO.Compression.ZipFile.OpenRead(sMonth & ".zip")
            Assert.Single(oZip.Entries, Function(e) e.FullName = "2026/12/15/call-5.mp3")
        End Using
        Assert.Contains("201", File.ReadAllText(sMonth & ".html"))
        Assert.Contains("2026-12-15", File.ReadAllText(sMonth & ".log"))
    End Sub

    <Fact>
    Public Sub ACallLargerThanTheArchiveLimitStillGoesIntoAnArchive()
        Chilkat.Zip.AcceptUnlockForTests(True)
        Dim lDefaultMaxSize As Long = Settings.ArchiveMaxSizeBytes
        Settings.ArchiveMaxSizeBytes = 1000
        WaitFor(Function() GetArchiveMaxSizeBytes() = 1000, 6)
        QueueUploadedCall()

        Assert.True(WaitFor(Function() Directory.GetFiles(AppFolder & "Archives").Length = 0, 15), "the archive monitor takes the record")
        Assert.Single(Directory.GetFiles(ArchiveFolder, "*.zip"))
        ' The service reads the limit through a 5 s cache, which the next test must not meet.
        Settings.ArchiveMaxSizeBytes = lDefaultMaxSize
        WaitFor(Function() GetArchiveMaxSizeBytes() = lDefaultMaxSize, 6)
    End Sub

    <Fact>
    Public Sub WithoutUnlockTheArchiveMonitorLogsTheRefusalAndKeepsTheRecord()
        QueueUploadedCall()
        Assert.True(WaitFor(Function() LogText("*Archive.txt").Contains("Invalid zip component serial number"), 15))
        Assert.Single(Directory.GetFiles(AppFolder & "Archives", "CallRecord*.xml"))
    End Sub

    Private Function LogText(sPattern As String) As String
        Dim sText As String = String.Empty
        For Each sFile In Directory.GetFiles(LogFolder, sPattern, SearchOption.AllDirectories)
            Using oReader As New StreamReader(New FileStream(sFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                sText &= oReader.ReadToEnd
            End Using
        Next
        Return sText
    End Function
End Class

Public Class PostProcessTests
    Inherits ApiTestBase

    ''' <summary>
    ''' G.711 audio: the WAV of the in-process step starts with the table's tokens, which ffmpeg cannot
    ''' read, so the call is put aside instead of being taken again and again.
    ''' </summary>
    <Fact>
    Public Sub CallWhoseAudioCannotBeProcessedIsPutAside()
        Directory.CreateDirectory(PostProcessQueue)
        Dim oRecord As New CallRecordDocumentClass With {.CallID = "call-6", .StartDateTimeUTC = Date.UtcNow, .DurationSec = 1}
        oRecord.Caller.AudioFilenames.Add("call-6.caller.alaw")
        oRecord.Destination.AudioFilenames.Add("call-6.destination.alaw")
        File.WriteAllBytes(Path.Combine(PostProcessQueue, "call-6.caller.alaw"), New Byte(7999) {})
        File.WriteAllBytes(Path.Combine(PostProcessQueue, "call-6.destination.alaw"), New Byte(7999) {})
        oRecord.Save(Path.Combine(PostProcessQueue, StringTable.CachedString67()))
        Service.StartService()

        Assert.True(WaitFor(Function() Directory.GetFiles(PostProcessQueue).Length = 0, 15))
        Assert.True(File.Exists(AppFolder & StringTable.GetString2534() & StringTable.CachedString67()))
        Assert.True(File.Exists(AppFolder & StringTable.GetString2534() & "call-6.caller.alaw"))
    End Sub

    ''' <summary>
    ''' The in-process G.711 step of the post-processor. The WAV header's chunk tags are entries of
    ''' the hidden-string table, so the file starts with their tokens; the samples follow it.
    ''' </summary>
    <Fact>
    Public Sub ALawAudioIsDecodedToLinearSamplesBehindTheTableHeader()
        Service.StartService()
        Dim sAudio As String = Path.Combine(LogFolder, "party.alaw")
        File.WriteAllBytes(sAudio, {&HD5, &H55, &HAA, &H2A})

        ConvertAudioFileTo8K16BitLinearPCMWav(sAudio, Path.Combine(LogFolder, "party.wav"))

        Dim bWav As Byte() = File.ReadAllBytes(Path.Combine(LogFolder, "party.wav"))
        Assert.StartsWith(StringTable.GetString2569(), Text.Encoding.ASCII.GetString(bWav))
        Dim oSamples = Enumerable.Range(0, 4).Select(Function(i) BitConverter.ToInt16(bWav, bWav.Length - 8 + 2 * i))
        Assert.Equal(New Short() {8, -8, 32256, -32256}, oSamples.ToArray())
    End Sub

    ''' <summary>
    ''' The external tools' steps write the file they are asked for: a WAV input (ffmpeg, then SoX to
    ''' 8 kHz), raw signed-linear input at 8 and 12 kHz, the join of several WAVs, the normalised copy
    ''' and the copy without the silence at either end.
    ''' </summary>
    <Fact>
    Public Sub AudioStepsWriteTheRequestedFile()
        Service.StartService()
        Dim sIn As String = Path.Combine(LogFolder, "in")
        File.WriteAllBytes(sIn & ".wav", Wav(Enumerable.Range(0, 16000).Select(Function(i) If(i < 4000 OrElse i >= 12000, 0S, CShort(8000 * Math.Sin(i)))).ToArray()))
        File.WriteAllBytes(sIn & ".slin8k", New Byte(15999) {})
        File.WriteAllBytes(sIn & ".slin12k", New Byte(23999) {})
        Dim lPieces As New List(Of String)
        For Each sExtension In {".wav", ".slin8k", ".slin12k"}
            lPieces.Add(Path.Combine(LogFolder, "out" & sExtension & ".wav"))
            ConvertAudioFileTo8K16BitLinearPCMWav(sIn & sExtension, lPieces.Last())
        Next
        AppendWav(lPieces.ToArray(), Path.Combine(LogFolder, "joined.wav"))
        NormaliseWav(Path.Combine(LogFolder, "joined.wav"), Path.Combine(LogFolder, "normalised.wav"))
        TrimWavFile(sIn & ".wav", Path.Combine(LogFolder, "trimmed.wav"))

        Assert.Equal({2.0, 1.0, 1.0, 4.0, 4.0}, lPieces.Concat({"joined.wav", "normalised.wav"}).Select(Function(sFile) Seconds(Path.Combine(LogFolder, sFile))))
        Assert.InRange(Seconds(Path.Combine(LogFolder, "trimmed.wav")), 0.9, 1.1)
    End Sub

    ''' <summary>The length of an 8 kHz 16-bit mono WAV file.</summary>
    Private Shared Function Seconds(sFile As String) As Double
        Dim bWav As Byte() = File.ReadAllBytes(sFile)
        Assert.Equal(16000, BitConverter.ToInt32(bWav, 28))
        Return (bWav.Length - Text.Encoding.ASCII.GetString(bWav).IndexOf("data") - 8) / 16000
    End Function
End Class
