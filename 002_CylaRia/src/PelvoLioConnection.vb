Imports System.IO
Imports Aliasing
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Client of the vendor's API: call uploads, the recording node's ping, tasks and diagnostic
''' files, and the latest client software. Every request goes through WebHelper with Basic auth of
''' the upload account (username@domain), to the API host that HandsetMonitorClass also calls.
''' A status outside 2xx throws, with the status in the message.
''' </summary>
Public Class PelvoLioConnection

    Public Const API_BASE_URI As String = "https://api.pelvolio.com"

    Public Enum eCallUploadResult
        SuccessStoredInAccount
        SuccessNotStoredInAccount
    End Enum

    Public Class ClientSoftwareResponseClass
        Public Property version As String = String.Empty
        Public Property downloadurl As String = String.Empty
    End Class

    ''' <summary>
    ''' Uploads a processed call: its record and its audio, which lies encrypted beside the record.
    ''' The server answers whether it stored the call in the account; a call it already holds is
    ''' not stored again.
    ''' </summary>
    Public Function CallUpload(ByVal cd As CallRecordDocumentClass) As eCallUploadResult
        Dim bAudio As Byte() = EncryptionUtilitiesModule.DecryptFile(Path.Combine(Path.GetDirectoryName(cd.Filename), cd.ProcessedAudioFilename))
        Dim oCall = New With {.callid = cd.CallID, .voipcallid = cd.VoIPCallID, .startdatetimeutc = cd.StartDateTimeUTC, .durationsec = cd.DurationSec,
                              .caller = cd.Caller, .destination = cd.Destination, .diversion = cd.Diversion,
                              .location = SettingsAccess.Settings.Location, .audiofilename = cd.ProcessedAudioFilename, .audio = Convert.ToBase64String(bAudio)}
        Dim oResult As WebHelper.SendHttpWebRequestResult = Send(WebHelper.SendHttpWebRequestJSON("POST", API_BASE_URI & "/calls", AccountName(), SettingsAccess.Settings.UploadPassword, oCall, True))
        Main.hUploadLog.LogNormal("Uploaded call " & cd.ToString() & ".")
        If JObject.Parse(oResult.Body).Value(Of Boolean)("stored") Then Return eCallUploadResult.SuccessStoredInAccount
        Return eCallUploadResult.SuccessNotStoredInAccount
    End Function

    ''' <summary>
    ''' Uploads one file that a server task produced.
    ''' </summary>
    Public Sub UploadDiagnosticFile(ByVal lTaskID As Long, ByVal sName As String, ByVal sFilename As String)
        Send(WebHelper.SendHttpWebRequestBinary("POST", NodeURI() & "/tasks/" & lTaskID.ToString() & "/files/" & Uri.EscapeDataString(sName), AccountName(), SettingsAccess.Settings.UploadPassword, "application/octet-stream", File.ReadAllBytes(sFilename), True))
        Main.hRequestLog.LogNormal("Uploaded '" & sName & "' of task " & lTaskID.ToString() & ".")
    End Sub

    ''' <summary>
    ''' Throws unless the server accepts the given account.
    ''' </summary>
    Public Shared Sub VerifyCredentials(ByVal sDomainName As String, ByVal sUsername As String, ByVal sPassword As String)
        Send(WebHelper.SendHttpWebRequestText("GET", API_BASE_URI & "/account", sUsername & "@" & sDomainName, sPassword, Nothing))
    End Sub

    ''' <summary>
    ''' The recording node's ping, with the phone registrations when they changed (else Nothing).
    ''' </summary>
    Public Shared Sub RecordingNodeUpdate(ByVal oRegistrations As RegistrationsClass.RegistrationClass())
        Dim oNode = New With {.machinename = Main.gMachineName, .version = Main.gClientSoftwareVersion, .registrations = oRegistrations}
        Send(WebHelper.SendHttpWebRequestJSON("PUT", NodeURI(), AccountName(), SettingsAccess.Settings.UploadPassword, oNode))
    End Sub

    Public Shared Function GetLatestClientSoftwareDetails() As ClientSoftwareResponseClass
        Return JsonConvert.DeserializeObject(Of ClientSoftwareResponseClass)(Send(WebHelper.SendHttpWebRequestText("GET", API_BASE_URI & "/software/latest", AccountName(), SettingsAccess.Settings.UploadPassword, Nothing)).Body)
    End Function

    ''' <summary>
    ''' Waits up to the timeout for tasks that the server has for this node, and writes each into
    ''' the requests folder ("request ID.json") for the request-process monitor.
    ''' </summary>
    Public Shared Sub RecordingNodeTasksRetrieve(ByVal tsTimeout As TimeSpan)
        Dim oResult As WebHelper.SendHttpWebRequestResult = Send(WebHelper.SendHttpWebRequestText("GET", NodeURI() & "/tasks?wait=" & CInt(tsTimeout.TotalSeconds).ToString(), AccountName(), SettingsAccess.Settings.UploadPassword, Nothing, True))
        For Each oTask As JObject In JArray.Parse(oResult.Body)
            File.WriteAllText(Path.Combine(Main.gApplicationPath & App.Text.StringTable.LazyString1525(), "request " & oTask.Value(Of Long)("id").ToString() & ".json"), oTask.ToString())
            Main.hRequestLog.LogNormal("Received task " & oTask.ToString(Formatting.None) & ".")
        Next
    End Sub

    Private Shared Function AccountName() As String
        Return SettingsAccess.Settings.UploadUsername & "@" & SettingsAccess.Settings.UploadDomainName
    End Function

    Private Shared Function NodeURI() As String
        Return API_BASE_URI & "/recordingnodes/" & Uri.EscapeDataString(Main.gMachineSid.ToString())
    End Function

    Private Shared Function Send(ByVal oResult As WebHelper.SendHttpWebRequestResult) As WebHelper.SendHttpWebRequestResult
        If oResult.StatusCode < 200 OrElse oResult.StatusCode > 299 Then Throw New Exception("HTTP " & oResult.StatusCode.ToString() & " " & oResult.StatusDescription)
        Return oResult
    End Function

End Class
