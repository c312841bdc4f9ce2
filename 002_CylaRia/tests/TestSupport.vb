Imports Xunit

' The service's parts share globals (logs, settings, the call list), so tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Opens the service's main log once, in a temporary folder, as Main_Service does at start.</summary>
Friend Module TestSupport
    Friend Sub OpenLog()
        If hLog IsNot Nothing Then Return
        Dim sPath As String = IO.Path.Combine(IO.Path.GetTempPath(), "cylaria-tests-" & Process.GetCurrentProcess().Id) & IO.Path.DirectorySeparatorChar
        IO.Directory.CreateDirectory(sPath)
        hLog = New ArchiveQueueUpload.PelvoLio.Library.Log.LogFile
        hLog.Open(sPath, "Service", "txt", 1, ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_LEVEL_TYPE.LOG_NORMAL Or ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_LEVEL_TYPE.LOG_DEBUG, ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_FILE)
    End Sub

    ''' <summary>Polls until the condition holds or the time is up.</summary>
    Friend Function WaitFor(oCondition As Func(Of Boolean), iSeconds As Integer) As Boolean
        Dim t As Date = Date.UtcNow.AddSeconds(iSeconds)
        While Date.UtcNow < t
            If oCondition() Then Return True
            Threading.Thread.Sleep(50)
        End While
        Return oCondition()
    End Function
End Module
