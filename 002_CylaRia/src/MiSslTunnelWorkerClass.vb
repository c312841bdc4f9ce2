' Runs a background thread that drives a native SSL tunnel from first start-up to running tunnels,
' taking one step per second. Start ends any earlier thread and launches ThreadFunc. Stop sets
' RequestStop and waits for that thread to end. Status reads the tunnel state from whichever
' thread calls it. ThreadFunc makes sure a config file exists and creates the tunnel object. On
' each pass it then queries the tunnel's state and takes the single action that state calls for:
' generate a certificate request, send it, check for and retrieve the certificate, or start the
' tunnels. The tunnel object is shared between ThreadFunc, which creates and closes it, and
' Status, which only queries it.
Imports System.Threading
Public Class MiSslTunnelWorkerClass
   ''' <summary>
   ''' Holds the thread from the latest Start; Stop sets it back to Nothing once that thread has
   ''' ended.
   ''' </summary>
   Private Property oThread As Thread = Nothing
   ''' <summary>
   ''' Written by Start and Stop on the caller's thread and read by ThreadFunc only after each pass,
   ''' so a stop takes effect at the end of a pass.
   ''' </summary>
   Private Property RequestStop As Boolean = False

   ''' <summary>
   ''' Nothing until ThreadFunc first constructs the tunnel successfully, which is what lets Status
   ''' report UNINITIALIZED before then.
   ''' </summary>
   Private Property oMiSslTunnel As MiSslTunnelClass = Nothing
   Public Sub Start()
 Try
  ' Stopping first ends any thread from an earlier Start before a new one is made. RequestStop is
  ' cleared only afterwards because Stop leaves it True, and a new thread that saw True would quit
  ' after its first pass.
  Me.Stop()
  RequestStop = False
  oThread = New Thread(AddressOf ThreadFunc)
  oThread.Name = "MiSslTunnelWorker"
  oThread.Start()
  oThread.Priority = ThreadPriority.Normal
 Catch ex As Exception
  hLog.LogNormal("MiSslTunnelWorkerClass.Start Caught exception: " + ex.Message + vbCrLf + ex.StackTrace + vbCrLf)
  Throw
 End Try
End Sub
''' <summary>
''' Blocks the caller until ThreadFunc has returned. ThreadFunc checks the flag after a pass and
''' then sleeps 1000 ms, so a request made during the sleep waits out the sleep and one more pass.
''' </summary>
Public Sub [Stop]()
 Try
  If oThread Is Nothing Then
   Return
  End If
  hLog.LogDebug("MiSslTunnelWorkerClass.Stop Requesting thread stop.")
  RequestStop = True
  '' Wait for the thread to stop
  Try
   ' Polls every 10 ms instead of joining; the loop ends once the state reads Stopped.
   While oThread.ThreadState <> ThreadState.Stopped
    Thread.Sleep(10)
   End While ' While Thread State <> Stopped
  Catch ex As Exception
   '' If the thread was stopped before we checked ThreadState we will get an exception
   '' That's OK. We want the thread stopped
  End Try
  ' Clearing the reference makes a later Stop return at once.
  oThread = Nothing
 Catch ex As Exception
  hLog.LogNormal("MiSslTunnelWorkerClass.Stop Caught exception: " + ex.Message + vbCrLf + ex.StackTrace + vbCrLf)
  Throw
 End Try
End Sub
   ''' <summary>
   ''' Before ThreadFunc has constructed the tunnel, this returns UNINITIALIZED without touching
   ''' native code. After that it calls QueryStatus on the caller's thread while the worker may be
   ''' using the same object.
   ''' </summary>
   Public Function Status() As MiSslTunnelDllWrapper.MiSslTunnelStatus_t
       Try
           If oMiSslTunnel Is Nothing Then Return MiSslTunnelDllWrapper.MiSslTunnelStatus_t.UNINITIALIZED
           Return oMiSslTunnel.QueryStatus()
       Catch ex As Exception
           hLog.LogNormal("MiSslTunnelWorkerClass.Status Caught exception: " + ex.Message + vbCrLf + ex.StackTrace + vbCrLf)
           Throw
       End Try
   End Function ' Status
   Private Sub ThreadFunc()
       Try
           Const sDefaultConfigFile As String = "\\cfg\misslConfig.ini"
           Const sPassword As String = ""
           ' The config path is the directory of the entry assembly's first module with the
           ' constant appended, so it depends on where the executable lives, not on the current
           ' directory.
           Dim sConfigFile As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().GetModules()(0).FullyQualifiedName) + sDefaultConfigFile
           ' A missing file is generated with local port 6810 and debug logging off; an existing
           ' file is used as it is, so edits to it survive restarts.
           If Not IO.File.Exists(sConfigFile) Then
               MiSslTunnelClass.CreateIniFile(sConfigFile, Aliasing.SettingsAccess.Settings.MitelTunnelIPAddress, 6810, False)
               hLog.LogNormal("ThreadFunc created new INI File '" + sConfigFile + "'")
           End If
           ' The constructor throws if the file is missing or the native create fails. That
           ' exception skips the loop and the Finally below and ends in the outer Catch, and the
           ' thread exits without retrying.
           oMiSslTunnel = New MiSslTunnelClass(sConfigFile, sPassword)
           Dim eStatus As MiSslTunnelDllWrapper.MiSslTunnelStatus_t
           ' The Try starts only after construction, so the Finally only ever closes an object
           ' that exists.
           Try
           While True
               eStatus = oMiSslTunnel.QueryStatus()
               ' Each state triggers at most one action per pass. A failed action is only logged,
               ' and because the state is queried again on the next pass, it is retried a second
               ' later.
               Select Case eStatus
                   Case MiSslTunnelDllWrapper.MiSslTunnelStatus_t.UNINITIALIZED
                       hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] MiSSL InstStatusReturn state is UNINITIALIZED!? How'd that happen?" + vbCrLf)
                   Case MiSslTunnelDllWrapper.MiSslTunnelStatus_t.CA_NOT_CREATED
                       ' No call of the wrapper creates the CA, so this state is logged and
                       ' queried again on the next pass.
                       hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] MiSSL InstStatusReturn state is CA_NOT_CREATED" + vbCrLf)
                   Case MiSslTunnelDllWrapper.MiSslTunnelStatus_t.CERT_REQUEST_NOT_CREATED
                       hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] MiSSL InstStatusReturn state is CERT_REQUEST_NOT_CREATED" + vbCrLf)
                       Try
                           oMiSslTunnel.InstGenerateCertRequest()
                           hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] Now Requesting certificate")
                       Catch ex As Exception
                           hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] Caught exception :" + ex.Message + vbCrLf)
                       End Try
                   Case MiSslTunnelDllWrapper.MiSslTunnelStatus_t.CERT_REQUEST_NOT_SENT
                       hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] MiSSL InstStatusReturn state is CERT_REQUEST_NOT_SENT" + vbCrLf)
                       Try
                           oMiSslTunnel.InstSendCertRequest()
                           hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] Sending certificate")
                       Catch ex As Exception
                           hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] InstSendCertRequest failed, ex=" + ex.Message + vbCrLf)
                       End Try
                   Case MiSslTunnelDllWrapper.MiSslTunnelStatus_t.AWAITING_CERTIFICATE
                       hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] MiSSL InstStatusReturn state is AWAITING_CERTIFICATE" + vbCrLf)
                       ' InstQueryCertificateStatus returns a result code instead of throwing,
                       ' which lets this nested Select tell apart ready, still waiting, and
                       ' anything else.
                       Select Case oMiSslTunnel.InstQueryCertificateStatus()
                           Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_SUCCESS
                               '' Good.
                               Try
                                   ' The result code returned here is not examined; only an
                                   ' exception gets logged, and the next pass queries the state
                                   ' again either way.
                                   oMiSslTunnel.InstRetrieveCertificate()
                                   hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] Retrieving Certificate" + vbCrLf)
                               Catch ex As Exception
                                   hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] InstRetrieveCertificate failed. ex=" + ex.Message + vbCrLf)
                               End Try
                           Case MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_PENDING, MiSslTunnelDllWrapper.MiSslTunnelResult_t.MST_STATUS_QUEUED
                               '' That's ok. It hasn't happened yet.
                               hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] Still awaiting certificate..." + vbCrLf)
                           ' Nothing changes state here, so while the tunnel stays in
                           ' AWAITING_CERTIFICATE this message is logged once per pass.
                           Case Else
                               '' Something's wrong.
                               hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] Certificate request rejected!" + vbCrLf)

                       End Select '  oMiSslTunnel.InstQueryCertificateStatus()
                   Case MiSslTunnelDllWrapper.MiSslTunnelStatus_t.READY_TO_GO
                       hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] MiSSL InstStatusReturn state is READY_TO_GO" + vbCrLf)
                       Try
                           oMiSslTunnel.InstStartTunnels()
                           hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] Starting Tunnels" + vbCrLf)
                       Catch ex As Exception
                           hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] InstStartTunnels failed, ex=" + ex.Message + vbCrLf)
                       End Try
                   Case MiSslTunnelDllWrapper.MiSslTunnelStatus_t.TUNNELS_RUNNING
                       '' Do nothing. This is where we want to be.
                   Case Else
                       ' An unrecognised status ends the worker: the exception leaves the loop,
                       ' the Finally closes the tunnel, and the outer Catch logs it.
                       Throw New System.Exception("Unknown Response.")
               End Select  ' Select Case eStatus
               ' The flag is checked after the pass's action and before the sleep.
               If RequestStop = True Then
                   hLog.LogNormal("[MiSslTunnelWorkerClass.ThreadFunc ] Requested to exit. Quitting thread now." + vbCrLf)
                   Exit While
               End If
               ' Sets the one-second pace of both the state machine and its status logging.
               Thread.Sleep(1000)
           End While ' While True - wait here for an exit request.
           Finally
           ' The tunnel is closed on a requested exit and also when an exception leaves the loop.
           oMiSslTunnel.Close()
           End Try
       Catch ex As Exception
           ' Catching here ends the thread with a log entry instead of an unhandled exception, and
           ' Stop's wait then sees the thread Stopped.
           hLog.LogNormal("MiSslTunnelWorkerClass.ThreadFunc Caught exception: " + ex.Message + vbCrLf + ex.StackTrace + vbCrLf)
       End Try
   End Sub ' ThreadFunc
End Class
