Imports Xunit

''' <summary>Opens the service's main log once, in a temporary folder, as Main_Service does at start.</summary>
Friend Module TestSupport
    Private oTestLog As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile = Nothing

    Friend Sub OpenLog()
        ' Part 004's controller and the MiSSL tunnel worker write beside the entry assembly, which a
        ' test domain lacks; running the SRC stand-in's exe here (it only prints its usage) gives the
        ' domain one in the test folder, as the service's exe is under mono-service.
        If Reflection.Assembly.GetEntryAssembly() Is Nothing Then AppDomain.CurrentDomain.ExecuteAssembly(GetType(MitelSRC.SrcPeer).Assembly.Location)
        If oTestLog Is Nothing Then
            Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "cylaria-tests-" & Process.GetCurrentProcess().Id) & IO.Path.DirectorySeparatorChar
            IO.Directory.CreateDirectory(sPath)
            oTestLog = New ArchiveQueueUpload.PelvoLio.Library.Log.LogFile
            oTestLog.Open(sPath, "Service", "txt", 1, ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_LEVEL_TYPE.LOG_NORMAL Or ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_LEVEL_TYPE.LOG_DEBUG, ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_FILE)
        End If
        ' A service test closes the service's log when it stops the service.
        hLog = oTestLog
    End Sub

    ''' <summary>A loopback TCP port that is free now.</summary>
    Friend Function FreePort() As Integer
        Dim oListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        oListener.Start()
        FreePort = CType(oListener.LocalEndpoint, Net.IPEndPoint).Port
        oListener.Stop()
    End Function

    ''' <summary>Polls until the condition holds or the time is up.</summary>
    Friend Function WaitFor(oCondition As Func(Of Boolean), Optional iSeconds As Integer = 5) As Boolean
        Dim t As Date = Date.UtcNow.AddSeconds(iSeconds)
        While Date.UtcNow < t
            If oCondition() Then Return True
            Threading.Thread.Sleep(50)
        End While
        Return oCondition()
    End Function
End Module
