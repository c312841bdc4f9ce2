' Keeps a shared list of enabled handset identifiers current by polling a REST endpoint on a
' background thread and caching the result in a comma-separated file. Start clears out any running
' worker through Stop, then launches Run on a new thread. Stop sets the RequestStop flag and waits
' for that thread to end. Run seeds gEnabledHandset from the file, then repeatedly fetches the
' list, swaps in a freshly built bag, rewrites the file only when the set changed, and waits
' before the next pass. A failed request leaves the previous list in place.
Imports System.Threading
Imports System.IO
Imports System.Text
Imports RestSharp
Imports Newtonsoft.Json
Imports Aliasing

Public Class HandsetMonitorClass

    Private Const API_BASE_URI As String = "https://api.pelvolio.com"
    Private tHandsetMonitor As Thread = Nothing
    ''' <summary>
    ''' Polled by Run's main loop and by its sleep loop, so a stop takes effect soon after the
    ''' current pass's request or file write ends.
    ''' </summary>
    Private Property RequestStop As Boolean = False
    Public Sub Start()
        Try
            ' Calling Stop first keeps this instance to one worker thread; Stop returns at once
            ' when no thread exists.
            [Stop]()
            RequestStop = False
            tHandsetMonitor = New Thread(AddressOf Run)
            tHandsetMonitor.Name = "HandsetMoniotr"
            tHandsetMonitor.Start()
        Catch ex As Exception
            hLog.LogNormal("HandsetMonitor Start ERROR: " + ex.Message + vbCrLf + ex.StackTrace)
            Throw
        End Try
    End Sub
    Public Sub [Stop]()
        Try
            If tHandsetMonitor Is Nothing Then
                Return
            End If
            hLog.LogDebug("HandsetMonitor Stop")
            RequestStop = True
            Try
                ' Any error raised while waiting is swallowed so the thread reference is still
                ' cleared below.
                While tHandsetMonitor.ThreadState <> ThreadState.Stopped
                    Thread.Sleep(10)
                End While
            Catch ex As Exception
                'do nothing
            End Try
            tHandsetMonitor = Nothing
        Catch ex As Exception
            hLog.LogNormal("HandsetMonitor Stop ERROR: " + ex.Message + vbCrLf + ex.StackTrace)
            Throw
        End Try
    End Sub
    Public Sub Run()
        Try
            hLog.LogDebug("HandsetMonitor Run")
            Dim enabledHandsetFile As String = (Main.gApplicationPath & "enabled.handsets")
            ' A new empty bag is assigned on each Run, so a missing file leaves the list empty
            ' until the first successful fetch.
            gEnabledHandset = New Concurrent.ConcurrentBag(Of String)
            If File.Exists(enabledHandsetFile) Then
                hLog.LogNormal("HandsetMonitor: loading enabled handsets from enabled.handset")
                ' For example, "A,,B" splits into A, an empty entry and B, and the empty entry is
                ' skipped below.
                Dim enabledHandsets As String() = IO.File.ReadAllText(enabledHandsetFile).Trim.Split(","c)
                For Each hs As String In enabledHandsets
                    If Not String.IsNullOrEmpty(hs) Then gEnabledHandset.Add(hs)
                Next
            End If
            While (Not RequestStop)
                Dim _CurrentEnabledHandsets As New List(Of String)
                ' Copy of the list taken before the fetch and compared afterwards to decide
                ' whether the file needs rewriting.
                _CurrentEnabledHandsets.AddRange(gEnabledHandset)
                Try
                    Dim gClient As New RestSharp.RestClient(API_BASE_URI)
                    Dim gRequest As New RestSharp.RestRequest("handsets", RestSharp.Method.GET)
                    gRequest.AddHeader("Accept", "application/json")
                    ' The credential is username@domain:password, UTF-8 encoded then Base64, read
                    ' from settings on every pass.
                    gRequest.AddHeader("Authorization", $"Basic {Convert.ToBase64String(Encoding.UTF8.GetBytes($"{SettingsAccess.Settings.UploadUsername}@{SettingsAccess.Settings.UploadDomainName}:{SettingsAccess.Settings.UploadPassword}"))}")
                    Dim gResult As IRestResponse = gClient.Execute(gRequest)
                    If gResult.IsSuccessful AndAlso Not gResult.Content Is Nothing Then
                        ' The body is read as a JSON array of objects, each of which may carry an
                        ' m_enabledhandset array.
                        Dim _handsets As Dictionary(Of String, Object)() = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object)())(gResult.Content)

                        Dim _newEnabledHandset As New Concurrent.ConcurrentBag(Of String)
                        hLog.LogNormal($"HandsetMonitor: loading enabled handsets from pelvolio.com")
                        For Each idic As Dictionary(Of String, Object) In _handsets
                            ' An object without this key makes the indexer throw, so the Catch
                            ' below logs it and the previous list stays for this pass.
                            If idic("m_enabledhandset") IsNot Nothing Then
                                For Each _value In (CType(idic("m_enabledhandset"), IEnumerable))
                                    ' Entries are merged across all objects without duplicates;
                                    ' for example ["A","B"] and ["B"] give A and B.
                                    If Not _newEnabledHandset.Contains(CStr(_value)) AndAlso Not String.IsNullOrEmpty(CStr(_value)) Then _newEnabledHandset.Add(CStr(_value))
                                Next
                            End If
                        Next
                        ' The whole bag is replaced by a single reference assignment instead of
                        ' being edited in place.
                        gEnabledHandset = _newEnabledHandset
                    Else
                        hLog.LogNormal("HandsetMonitor: GET Reply: " + gResult.StatusDescription)
                    End If
                Catch ex As Exception
                    hLog.LogNormal("HandsetMonitor: GET Error " + ex.Message + vbCrLf + ex.StackTrace)
                End Try

                'Only write the handsets file if the enabled handsets changed
                If (_CurrentEnabledHandsets.Except(gEnabledHandset).Any OrElse gEnabledHandset.Except(_CurrentEnabledHandsets).Any) Then
                    ' The change test checks both directions and ignores order, so going from
                    ' {A,B} to {B,A} writes nothing while {A} to {A,C} writes.
                    Try
                        File.WriteAllText(enabledHandsetFile, String.Join(",", gEnabledHandset), Encoding.UTF8)
                        hLog.LogNormal("HandsetMonitor: write handsets to disk " + String.Join(",", gEnabledHandset))
                    Catch ex As Exception
                        hLog.LogNormal("HandsetMonitor: write handsets Error " + ex.Message + vbCrLf + ex.StackTrace)
                    End Try
                End If

                ' The wait is split into 100 ms steps so Stop is held up by at most about one step
                ' here.
                For iSleep As Integer = 1 To 1200                                  'sleep 120 sec before retry
                    If RequestStop Then Exit For
                    Thread.Sleep(100)
                Next
            End While
            hLog.LogDebug("HandsetMonitor Run Exit")
        Catch ex As Exception
            ' An error outside the per-pass Try, such as a failed read of the file at startup,
            ' ends the thread for good.
            hLog.LogNormal("HandsetMonitor Run ERROR: " + ex.Message + vbCrLf + ex.StackTrace)
        End Try
    End Sub

End Class
