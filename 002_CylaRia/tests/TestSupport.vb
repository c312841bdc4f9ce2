Imports Xunit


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

    ''' <summary>
    ''' Runs a test body in a new domain that loads this assembly's config: Mono's Web API self-host
    ''' needs its binding redirects to Web API 5.2.9, which the test host's own domain lacks. Web API
    ''' tests all run so, because Mono shares an assembly loaded from the GAC with later domains.
    ''' </summary>
    Friend Sub RunInConfiguredDomain(oBody As CrossAppDomainDelegate)
        Dim sAssembly As String = GetType(TestSupport).Assembly.Location
        Dim oDomain As AppDomain = AppDomain.CreateDomain("configured", Nothing, New AppDomainSetup With {.ApplicationBase = IO.Path.GetDirectoryName(sAssembly), .ConfigurationFile = sAssembly & ".config"})
        Try
            oDomain.SetData("body", oBody)
            oDomain.DoCallBack(AddressOf RunBody)
            Dim sFailure As String = CStr(oDomain.GetData("failure"))
            If sFailure IsNot Nothing Then Throw New Xunit.Sdk.XunitException(sFailure)
        Finally
            AppDomain.Unload(oDomain)
        End Try
    End Sub

    Private Sub RunBody()
        Try
            CType(AppDomain.CurrentDomain.GetData("body"), CrossAppDomainDelegate)()
        Catch ex As Exception
            AppDomain.CurrentDomain.SetData("failure", ex.ToString)
        End Try
    End Sub
End Module
