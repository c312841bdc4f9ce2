' Sends HTTP requests through one core routine that every typed overload calls, and runs a
' background thread that watches the local machine for an active firewall or antivirus product.
' The request routine gzips any body and applies proxy and Basic credentials from settings. It
' then waits on an asynchronous response in a short polling loop that can give up on shutdown,
' after three minutes, or when the clock jumps backward. HTTP error replies that carry a response
' come back as a result object instead of an exception. The monitor thread is controlled by Start
' and Stop through a shared stop flag, checks WMI first and the Defender service second, and
' raises or clears one shared alarm when a product appears or disappears.
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

#Region "WebHelper"

Public Module WebHelper

    ''' <summary>
    ''' Holds the reply of SendHttpWebRequest; StatusCode is the numeric HTTP code, so a 404 reply
    ''' gives 404 here rather than an exception.
    ''' </summary>
    Public Class SendHttpWebRequestResult
        Public Property StatusCode As Integer = 0
        Public Property StatusDescription As String = String.Empty
        Public Property Body As String = String.Empty
        Public Property Headers As WebHeaderCollection = Nothing
    End Class

    Public Sub AbortCurrent()
    End Sub

    ''' <summary>
    ''' The binary, JSON and text overloads differ only in how they build the byte body and content
    ''' type; each forwards to SendHttpWebRequest, passing False for bDontWaitOnShutdown unless a
    ''' value is given.
    ''' </summary>
    Public Function SendHttpWebRequestBinary(ByVal sMethod As String, ByVal sURL As String, ByVal sBasicAuthUsername As String, ByVal sBasicAuthPassword As String, ByVal sContentType As String, ByVal bData As Byte()) As SendHttpWebRequestResult
        Return SendHttpWebRequest(sMethod, sURL, sBasicAuthUsername, sBasicAuthPassword, Nothing, sContentType, bData, False)
    End Function

    Public Function SendHttpWebRequestBinary(ByVal sMethod As String, ByVal sURL As String, ByVal sBasicAuthUsername As String, ByVal sBasicAuthPassword As String, ByVal lAdditionalHeaders() As String, ByVal sContentType As String, ByVal bData As Byte()) As SendHttpWebRequestResult
        Return SendHttpWebRequest(sMethod, sURL, sBasicAuthUsername, sBasicAuthPassword, lAdditionalHeaders, sContentType, bData, False)
    End Function

    Public Function SendHttpWebRequestBinary(ByVal sMethod As String, ByVal sURL As String, ByVal sBasicAuthUsername As String, ByVal sBasicAuthPassword As String, ByVal sContentType As String, ByVal bData As Byte(), ByVal bDontWaitOnShutdown As Boolean) As SendHttpWebRequestResult
        Return SendHttpWebRequest(sMethod, sURL, sBasicAuthUsername, sBasicAuthPassword, Nothing, sContentType, bData, bDontWaitOnShutdown)
    End Function

    ''' <summary>
    ''' Serializes the object with Newtonsoft.Json and encodes the text as UTF-8 before sending it
    ''' as application/json.
    ''' </summary>
    Public Function SendHttpWebRequestJSON(ByVal sMethod As String, ByVal sURL As String, ByVal sBasicAuthUsername As String, ByVal sBasicAuthPassword As String, ByVal oJSONObject As Object) As SendHttpWebRequestResult
        Return SendHttpWebRequest(sMethod, sURL, sBasicAuthUsername, sBasicAuthPassword, Nothing, "application/json", Encoding.UTF8.GetBytes(Newtonsoft.Json.JsonConvert.SerializeObject(oJSONObject)), False)
    End Function

    Public Function SendHttpWebRequestJSON(ByVal sMethod As String, ByVal sURL As String, ByVal sBasicAuthUsername As String, ByVal sBasicAuthPassword As String, ByVal oJSONObject As Object, ByVal bDontWaitOnShutdown As Boolean) As SendHttpWebRequestResult
        Return SendHttpWebRequest(sMethod, sURL, sBasicAuthUsername, sBasicAuthPassword, Nothing, "application/json", Encoding.UTF8.GetBytes(Newtonsoft.Json.JsonConvert.SerializeObject(oJSONObject)), bDontWaitOnShutdown)
    End Function

    ''' <summary>
    ''' A Nothing body is passed on as Nothing, which makes the core routine send a zero
    ''' Content-Length and open no request stream.
    ''' </summary>
    Public Function SendHttpWebRequestText(ByVal sMethod As String, ByVal sURL As String, ByVal sBasicAuthUsername As String, ByVal sBasicAuthPassword As String, ByVal sBody As String) As SendHttpWebRequestResult
        If sBody Is Nothing Then
            Return SendHttpWebRequest(sMethod, sURL, sBasicAuthUsername, sBasicAuthPassword, Nothing, "text/plain", Nothing, False)
        End If
        Return SendHttpWebRequest(sMethod, sURL, sBasicAuthUsername, sBasicAuthPassword, Nothing, "text/plain", Encoding.UTF8.GetBytes(sBody), False)
    End Function

    Public Function SendHttpWebRequestText(ByVal sMethod As String, ByVal sURL As String, ByVal sBasicAuthUsername As String, ByVal sBasicAuthPassword As String, ByVal sBody As String, ByVal bDontWaitOnShutdown As Boolean) As SendHttpWebRequestResult
        If sBody Is Nothing Then
            Return SendHttpWebRequest(sMethod, sURL, sBasicAuthUsername, sBasicAuthPassword, Nothing, "text/plain", Nothing, bDontWaitOnShutdown)
        End If
        Return SendHttpWebRequest(sMethod, sURL, sBasicAuthUsername, sBasicAuthPassword, Nothing, "text/plain", Encoding.UTF8.GetBytes(sBody), bDontWaitOnShutdown)
    End Function

    ''' <summary>
    ''' No credentials, no extra headers and no body, so the Authorization and body steps are both
    ''' skipped.
    ''' </summary>
    Public Function SendHttpWebRequestText(ByVal sMethod As String, ByVal sURL As String) As SendHttpWebRequestResult
        Return SendHttpWebRequest(sMethod, sURL, Nothing, Nothing, Nothing, "text/plain", Nothing, False)
    End Function

    Public Function SendHttpWebRequest(ByVal sMethod As String, ByVal sURL As String, ByVal sBasicAuthUsername As String, ByVal sBasicAuthPassword As String, ByVal lAdditionalHeaders() As String, ByVal sContentType As String, ByVal bContent As Byte(), ByVal bDontWaitOnShutdown As Boolean) As SendHttpWebRequestResult

        ' The start time is taken before any setup, so the three-minute polling limit and the
        ' logged duration both include connection and upload time.
        Dim dtCreated As Date = Date.UtcNow

        Try

            ' These ServicePointManager settings are process-wide and are reapplied on every call,
            ' so they also govern every other request the process makes.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf Main.ValidateCertificate)
            System.Net.ServicePointManager.CheckCertificateRevocationList = False

            ' The connection limit scales with CPU cores: for example, 4 cores give 64 concurrent
            ' connections per endpoint.
            Dim ReqCount As Integer = Main.gCPUCoreCount * 16
            System.Net.ServicePointManager.DefaultConnectionLimit = ReqCount
            ' Without this, a request with a body would first wait for a 100 Continue reply before
            ' sending the gzip data.
            System.Net.ServicePointManager.Expect100Continue = False

            Dim vHttpWebRequest1 As HttpWebRequest = HttpWebRequest.Create(sURL)
            ' Timeout is in milliseconds, so two minutes gives 120000.
            vHttpWebRequest1.Timeout = TimeSpan.FromMinutes(2).TotalMilliseconds
            ' Each call opens its own connection instead of reusing a pooled one.
            vHttpWebRequest1.KeepAlive = False
            vHttpWebRequest1.PreAuthenticate = True
            vHttpWebRequest1.UserAgent = "PelvoLio/4.6.2 " & Main.gClientSoftwareVersion

            ' An empty proxy name sets Proxy to Nothing, which bypasses any system default proxy
            ' rather than falling back to it.
            If Aliasing.SettingsAccess.Settings.ProxyServername.Length = 0 Then
                vHttpWebRequest1.Proxy = Nothing
            Else
                vHttpWebRequest1.Proxy = New WebProxy(Aliasing.SettingsAccess.Settings.ProxyServername, Aliasing.SettingsAccess.Settings.ProxyPort)
                ' Proxy credentials are attached only when a username is configured, and the
                ' domain is passed with them.
                If Aliasing.SettingsAccess.Settings.ProxyAuthUsername.Length > 0 Then
                    vHttpWebRequest1.Proxy.Credentials = New NetworkCredential(Aliasing.SettingsAccess.Settings.ProxyAuthUsername, Aliasing.SettingsAccess.Settings.ProxyAuthPassword, Aliasing.SettingsAccess.Settings.ProxyAuthDomain)
                    Main.hUploadLog.LogDebug("Using HTTP proxy: [" & Aliasing.SettingsAccess.Settings.ProxyServername & ":" & Aliasing.SettingsAccess.Settings.ProxyPort.ToString & "], ProxyAuthDomain = [" & Aliasing.SettingsAccess.Settings.ProxyAuthDomain & "], Username = [" & Aliasing.SettingsAccess.Settings.ProxyAuthUsername & "]")
                Else
                    vHttpWebRequest1.Proxy.Credentials = Nothing
                    Main.hUploadLog.LogDebug("Using HTTP proxy: [" & Aliasing.SettingsAccess.Settings.ProxyServername & ":" & Aliasing.SettingsAccess.Settings.ProxyPort.ToString & "], No authentication details.")
                End If
            End If

            ' Basic auth is added only for a non-empty username and a password that is not
            ' Nothing, so an empty password is still sent. For example, user and pass become
            ' user:pass, encoded as dXNlcjpwYXNz.
            If sBasicAuthUsername IsNot Nothing AndAlso sBasicAuthUsername.Length > 0 AndAlso sBasicAuthPassword IsNot Nothing Then
                vHttpWebRequest1.Headers("Authorization") = "Basic " + Convert.ToBase64String(System.Text.ASCIIEncoding.Default.GetBytes(sBasicAuthUsername + ":" + sBasicAuthPassword))
            End If

            ' Each entry must be a complete "Name: value" string, as
            ' WebHeaderCollection.Add(String) parses it; a malformed or restricted header throws
            ' and ends the call through the outer handlers.
            If lAdditionalHeaders IsNot Nothing Then
                For Each sHeader As String In lAdditionalHeaders
                    vHttpWebRequest1.Headers.Add(sHeader)
                Next
            End If

            vHttpWebRequest1.Method = sMethod
            vHttpWebRequest1.ContentType = sContentType
            ' Nothing and a zero-length array are treated alike: Content-Length is 0 and no
            ' request stream is opened.
            If bContent Is Nothing OrElse bContent.Length = 0 Then
                vHttpWebRequest1.ContentLength = 0
            Else
                ' A non-empty body is always gzip-compressed and labelled with Content-Encoding
                ' gzip, so the receiver must decompress it whatever the content type.
                vHttpWebRequest1.Headers("Content-Encoding") = "gzip"
                Using msGzip As New MemoryStream
                    ' leaveOpen is True so the MemoryStream survives disposal of the GZipStream.
                    ' Disposing the GZipStream writes the final compressed block, which is why the
                    ' length is read only after End Using.
                    Using gzip As System.IO.Compression.GZipStream = New System.IO.Compression.GZipStream(msGzip, IO.Compression.CompressionMode.Compress, True)
                        gzip.Write(bContent, 0, bContent.Length)
                        gzip.Flush()
                    End Using
                    ' Content-Length must be set to the compressed size before GetRequestStream is
                    ' called.
                    vHttpWebRequest1.ContentLength = CInt(msGzip.Length)
                    Using rs As Stream = vHttpWebRequest1.GetRequestStream
                        msGzip.WriteTo(rs)
                    End Using
                End Using
            End If

            Dim vHttpWebResponse1 As HttpWebResponse = Nothing
            ' The callback fills in either the response or the exception, then signals this event;
            ' the polling loop below is its only waiter.
            Dim hAsyncWaitHandle As ManualResetEvent = New ManualResetEvent(False)
            Dim oAsyncException As Exception = Nothing

            vHttpWebRequest1.BeginGetResponse(Sub(ByVal result As System.IAsyncResult)
                                                  Try
                                                      vHttpWebResponse1 = vHttpWebRequest1.EndGetResponse(result)
                                                  Catch ex As Exception
                                                      oAsyncException = ex
                                                  End Try
                                                  hAsyncWaitHandle.Set()
                                              End Sub, Nothing)

            Try
                ' Waits in 10 ms slices, so the stop conditions below are checked about a hundred
                ' times a second while the request is outstanding.
                Do Until hAsyncWaitHandle.WaitOne(10)
                    If bDontWaitOnShutdown Then
                        If Main.oRequestUploadMonitor Is Nothing OrElse Main.oRequestUploadMonitor.RequestStop Then
                            'HTTP upload timer is not running, or will stop when queue is empty. Due to shutdown in progress, or future service job stop.
                            Throw New Exception(EXCEPTION_UPLOAD_IN_PROGRESS_ABORT)
                        End If
                    End If
                    ' A hard limit of three minutes from dtCreated, covering the whole call and
                    ' not only the wait for the response.
                    If dtCreated < Date.UtcNow.AddMinutes(-3) Then
                        Throw New Exception("Http response polling aborted, dtCreated is 3 minutes ago.")
                    End If
                    ' If the system clock moved backward past dtCreated, the three-minute check
                    ' above would otherwise never fire.
                    If dtCreated > Date.UtcNow Then
                        Throw New Exception("Http response polling aborted, dtCreated is in the future.")
                    End If
                Loop
            Catch
                ' Abort makes the pending callback run. Waiting for it here keeps the event alive
                ' until the callback has called Set, because Finally disposes the event next. A
                ' response that arrived anyway is closed before the original exception is
                ' rethrown.
                vHttpWebRequest1.Abort()
                hAsyncWaitHandle.WaitOne()
                If vHttpWebResponse1 IsNot Nothing Then
                    vHttpWebResponse1.Close()
                End If
                Throw
            Finally
                hAsyncWaitHandle.Dispose()
            End Try

            ' An exception captured on the callback thread is rethrown here, so the WebException
            ' handler below can still turn an HTTP error response into a result.
            If oAsyncException IsNot Nothing Then
                Throw oAsyncException
            End If

            Dim sContentEncoding As String = String.Empty
            ' StreamReader decodes as UTF-8 unless the body starts with a byte order mark.
            Using s As Stream = vHttpWebResponse1.GetResponseStream
                Using sr As StreamReader = New StreamReader(s)
                    Dim elapsedTime As Long = (Date.UtcNow - dtCreated).TotalMilliseconds
                    ' Only a duration of exactly 1 ms uses the singular unit word.
                    If elapsedTime = 1 Then
                        Main.hUploadLog.LogDebug("HTTP " & sMethod & " on [" & sURL & "] completed with success in " & elapsedTime.ToString & " millisecond, status code " & (CInt(vHttpWebResponse1.StatusCode)).ToString & " [" & " " & vHttpWebResponse1.StatusDescription & "]")
                    Else
                        Main.hUploadLog.LogDebug("HTTP " & sMethod & " on [" & sURL & "] completed with success in " & elapsedTime.ToString("#0.0") & " milliseconds, status code " & (CInt(vHttpWebResponse1.StatusCode)).ToString & " [" & " " & vHttpWebResponse1.StatusDescription & "]")
                    End If

                    ' The body is read inside the Using blocks, before the response stream is
                    ' closed.
                    Return New SendHttpWebRequestResult With {.StatusCode = CType(vHttpWebResponse1.StatusCode, Integer), .StatusDescription = vHttpWebResponse1.StatusDescription, .Headers = vHttpWebResponse1.Headers, .Body = sr.ReadToEnd()}
                End Using
            End Using
        Catch ex As WebException
            ' A WebException with a response means the server answered with an error status, and
            ' its status, headers and body are returned like a success. Without a response, as on
            ' a name lookup or connection failure, the exception is rethrown.
            If ex.Response IsNot Nothing Then
                Using oResponse As HttpWebResponse = ex.Response
                    Using s As Stream = oResponse.GetResponseStream
                        Using sr As StreamReader = New StreamReader(s)
                            Dim elapsedTime As Long = (Date.UtcNow - dtCreated).TotalMilliseconds
                            If elapsedTime = 1 Then
                                Main.hUploadLog.LogDebug("HTTP " & sMethod & " on [" & sURL & "] completed with success in " & elapsedTime.ToString & " millisecond, status code " & (CInt(oResponse.StatusCode)).ToString & " [" & " " & oResponse.StatusDescription & "]")
                            Else
                                Main.hUploadLog.LogDebug("HTTP " & sMethod & " on [" & sURL & "] completed with success in " & elapsedTime.ToString("#0.0") & " milliseconds, status code " & (CInt(oResponse.StatusCode)).ToString & " [" & " " & oResponse.StatusDescription & "]")
                            End If

                            Return New SendHttpWebRequestResult With {.StatusCode = CType(oResponse.StatusCode, Integer), .StatusDescription = oResponse.StatusDescription, .Headers = oResponse.Headers, .Body = sr.ReadToEnd()}
                        End Using
                    End Using
                End Using
            End If
            Throw
        Catch ex As Exception
            ' The shutdown abort is expected while the service stops, so it is rethrown without
            ' logging; every other exception is logged with its stack trace first.
            If Not ex.Message.Contains(EXCEPTION_UPLOAD_IN_PROGRESS_ABORT) Then
                Main.hUploadLog.LogNormal("HTTP SendHttpWebRequest [" & ex.Message & "]" & ex.StackTrace & "]")
            End If
            Throw
        End Try
    End Function

End Module

#End Region


#Region "ConnectionHelper"

Public Module ConnectionHelper

    ''' <summary>
    ''' Accepts a server certificate only when the SSL policy reports no errors; a name mismatch or
    ''' an untrusted chain makes it return False.
    ''' </summary>
    Private Function ValidateServerCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        Return sslPolicyErrors = SslPolicyErrors.None
    End Function

End Module

#End Region


#Region "FirewallMonitorClass"

Public Class FirewallMonitorClass

    ''' <summary>
    ''' The current worker thread; it is Nothing when the monitor is not running.
    ''' </summary>
    Dim hThread As Threading.Thread = Nothing


    ''' <summary>
    ''' Set by Stop and read by Run on the worker thread; Run checks it between checks and every 100
    ''' ms while sleeping.
    ''' </summary>
    Private Property RequestStop As Boolean = False


    ''' <summary>
    ''' Stop is called first, so a second Start replaces the running thread instead of leaving two
    ''' monitors raising the same alarm.
    ''' </summary>
    Public Sub Start()
        Try
            [Stop]()
            RequestStop = False
            hThread = New Threading.Thread(AddressOf Run)
            hThread.Name = "FirewallMonitor"
            hThread.Start()
        Catch ex As Exception
            Main.hLog.LogNormal("FirewallMonitor Start() [" & ex.Message & "] at [" & ex.StackTrace & "]")
            Throw
        End Try
    End Sub


    Public Sub [Stop]()
        Try
            If hThread Is Nothing Then
                Exit Sub
            End If

            Main.hLog.LogDebug("FirewallMonitor stopping...")

            ' Blocks until the worker reaches Stopped. Because Run's sleep checks the flag every
            ' 100 ms, this normally returns within about that time plus any WMI or service query
            ' already in progress.
            RequestStop = True
            Try
                While Not hThread.ThreadState = Threading.ThreadState.Stopped
                    Threading.Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try
            ' Cleared so that a later Stop returns at once and Start can create a fresh thread.
            hThread = Nothing
        Catch ex As Exception
            Main.hLog.LogNormal("FirewallMonitor Stop() [" & ex.Message & "] at [" & ex.StackTrace & "]")
            Throw
        End Try
    End Sub

    Public Sub Run()
        ' The last reported product name, which is Nothing while no alarm is raised; it lets the
        ' loop act only on transitions.
        Dim iAlarmTextLast As String = Nothing
        Try
            Main.hLog.LogDebug("FirewallMonitor running")

            Do Until RequestStop

                ' The Defender service check runs only when the WMI query finds no enabled product
                ' or fails.
                Dim iAlarmText As String = CheckWindowsOSMonitoringAPI()
                If iAlarmText Is Nothing Then
                    iAlarmText = CheckWindowsSecurityCenter()
                End If

                ' The alarm is raised on the change from nothing found to a product found, and
                ' cleared on the reverse change. A switch from one product name straight to
                ' another leaves iAlarmTextLast and the alarm text unchanged.
                If iAlarmTextLast Is Nothing AndAlso iAlarmText IsNot Nothing Then
                    Main.hLog.LogNormal("FirewallMonitor detected [" & iAlarmText & "] enabled, setting gAlarms to ON.")
                    Main.gAlarms.Set("WindowsFirewall", "Security product " & iAlarmText & " on local server is not configured correctly for PelvoLio.", 4, TimeSpan.FromDays(3))
                    iAlarmTextLast = iAlarmText
                ElseIf iAlarmTextLast IsNot Nothing AndAlso iAlarmText Is Nothing Then
                    Main.hLog.LogNormal("FirewallMonitor detected [" & iAlarmTextLast & "] disabled, setting gAlarms to CLEAR.")
                    Main.gAlarms.Clear("WindowsFirewall")
                    iAlarmTextLast = iAlarmText
                End If

                ' 300 sleeps of 100 ms give one check about every 30 seconds, while still reacting
                ' to RequestStop within 100 ms.
                For a = 1 To 300
                    If RequestStop Then
                        Exit For
                    End If
                    Threading.Thread.Sleep(100)
                Next

            Loop

            Main.hLog.LogDebug("FirewallMonitor exiting")
        Catch ex As Exception
            Main.hLog.LogNormal("FirewallMonitor Run() [" & ex.Message & "] at [" & ex.StackTrace & "]")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the display name of the first firewall product reported as enabled. It returns
    ''' Nothing when none is enabled, when the WMI scope cannot be connected, or on any error.
    ''' </summary>
    Private Shared Function CheckWindowsOSMonitoringAPI() As String
        Try
            ' Major version 5 and below use the root\SecurityCenter namespace; 6 and later use
            ' root\SecurityCenter2.
            Dim sSecurityCenterFriendlyName As String = If(Not System.Environment.OSVersion.Version.Major > 5, "SecurityCenter", "SecurityCenter2")
            Dim managementScope As New ManagementScope(String.Format("\\{0}\root\{1}", "localhost", sSecurityCenterFriendlyName), Nothing)

            Try
                ' A failed connection returns Nothing, so Run falls back to the service check.
                managementScope.Connect()
            Catch ex As Exception
                Return Nothing
            End Try

            Dim objectQuery As New ObjectQuery("SELECT displayName, productState FROM FirewallProduct")
            Using objectSearcher As New ManagementObjectSearcher(managementScope, objectQuery)
            Using objectCollection As ManagementObjectCollection = objectSearcher.Get()

            For Each managementObject As ManagementObject In objectCollection
                Dim displayName As String = CType(managementObject("displayName"), String)

                ' The enabled test depends on the OS major version: below 6 it reads a Boolean
                ' property, from 6 on it reads a bit in productState.
                If Environment.OSVersion.Version.Major < 6 Then
                    Dim isEnabled As Boolean = CType(managementObject("onAccessScanningEnabled"), Boolean)

                    If isEnabled Then
                        Return displayName
                    End If
                Else
                    ' SecurityCenter2 gives the state in productState, whose bit 12 (&H1000) is set
                    ' while the product is on.
                    Dim isEnabled As Boolean = (CInt(managementObject("productState")) And &H1000) <> 0
                    If isEnabled Then
                        Return displayName
                    End If
                End If

            Next
            End Using
            End Using

            Return Nothing
        Catch ex As System.Management.ManagementException
            ' An invalid class error, raised when the namespace has no FirewallProduct class, is
            ' treated as no product and is not logged; other management errors are logged.
            If ex.Message.ToLower.Contains("invalid class") Then
                Return Nothing
            End If
            Main.hLog.LogNormal("FirewallMonitor CheckWindowsOSMonitoringAPI 3 [" & ex.Message & "] at [" & ex.StackTrace & "]")
            Return Nothing
        Catch ex As Exception
            Main.hLog.LogNormal("FirewallMonitor CheckWindowsOSMonitoringAPI 3 [" & ex.Message & "] at [" & ex.StackTrace & "]")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns a fixed product name when an entry named WinDefend from
    ''' ServiceController.GetServices is running. It returns Nothing otherwise or on error.
    ''' </summary>
    Private Shared Function CheckWindowsSecurityCenter() As String
        Try

            Dim lServices() As ServiceProcess.ServiceController = ServiceProcess.ServiceController.GetServices
            For Each service As ServiceProcess.ServiceController In lServices
                If service.ServiceName = "WinDefend" AndAlso service.Status = ServiceProcess.ServiceControllerStatus.Running Then
                    Return "Microsoft Windows Defender"
                End If
            Next

            Return Nothing
        Catch ex As Exception
            Main.hLog.LogNormal("FirewallMonitor CheckWindowsSecurityCenter 3 [" & ex.Message & "] at [" & ex.StackTrace & "]")
            Return Nothing
        End Try
    End Function

End Class

#End Region
