''' <summary>
''' The recording service. OnStart opens the logs and starts each part in the order they depend on
''' each other; OnStop stops them in reverse. The telephony front-ends (the capture side) start only
''' when their own settings are filled in, and ReConfigureFunction restarts them.
''' </summary>
Public Class Main_Service
    Inherits System.ServiceProcess.ServiceBase

    Private oHardDriveMonitor As HardDriveMonitorClass = Nothing
    Private oNetSapiensListner As NetSapiensListnerClass = Nothing
    Private oMiSslTunnelWorker As MiSslTunnelWorkerClass = Nothing
    Private oMiSRCWorker As MiSRCWorkerClass = Nothing

    Public Sub New()
        ServiceName = "CylaRia"
    End Sub

    Protected Overrides Sub OnStart(args() As String)
        oService = Me
        gApplicationPath = IO.Path.GetDirectoryName(GetType(Main_Service).Assembly.Location) & IO.Path.DirectorySeparatorChar
        gVersion = GetType(Main_Service).Assembly.GetName.Version.ToString
        gClientSoftwareVersion = gVersion
        gMachineName = Environment.MachineName
        gMachineSid = If(IO.File.Exists("/etc/machine-id"), IO.File.ReadAllText("/etc/machine-id").Trim, Environment.MachineName)
        gCPUCoreCount = Environment.ProcessorCount
        OpenLogs()
        hLog.LogNormal("Service starting, version " & gVersion & ".")
        Try
            gAlarms = New AlarmsClass
            gEnabledHandset = New Concurrent.ConcurrentBag(Of String)
            gRecordingDisabled = False

            oMachineMonitor = New MachineMonitorClass : oMachineMonitor.Start()
            oRegistrations = New RegistrationsClass : oRegistrations.Start()
            oEthernetMonitor = New EthernetMonitor : oEthernetMonitor.Start()
            ' issue 5 (after sti-ready): register SystemTrayServerClass on the IPC channel here.

            ' issue 9: PostProcessClass, oUploadMonitor, ArchiveMonitorClass, oRequestUploadMonitor,
            '          ServerRequestDownloadMonitorClass and RecordingNodeSettingsMonitorClass start here.
            oRequestProcessMonitor = New RequestProcessMonitorClass : oRequestProcessMonitor.Start()

            oHardDriveMonitor = New HardDriveMonitorClass : oHardDriveMonitor.Start()
            ' issue 9: FirewallMonitorClass (DecoderSupportModule.vb) starts here.
            ' issue 7/9: WiresharkMonitorClass (Aliasing/MiscFunctionsClasses.vb) starts here.
            oReconfigureMonitor = New ReconfigureMonitorClass : oReconfigureMonitor.Start()

            StartCapture()
            hLog.LogNormal("Service started.")
        Catch ex As Exception
            hLog.LogException("Service start failed: " & ex.Message, ex)
            Throw
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        hLog.LogNormal("Service stopping.")
        StopCapture()
        If oReconfigureMonitor IsNot Nothing Then oReconfigureMonitor.Stop()
        If oHardDriveMonitor IsNot Nothing Then oHardDriveMonitor.Stop()
        If oRequestProcessMonitor IsNot Nothing Then oRequestProcessMonitor.Stop()
        ' issue 9: the queue workers stop here, in reverse order of their start.
        ' issue 5 (after sti-ready): unregister the IPC channel here.
        If oEthernetMonitor IsNot Nothing Then oEthernetMonitor.Stop()
        If oRegistrations IsNot Nothing Then oRegistrations.Stop()
        If oMachineMonitor IsNot Nothing Then oMachineMonitor.Stop()
        hLog.LogNormal("Service stopped.")
        For Each oLog In {hRequestLog, hArchiveLog, hPostProcessLog, hUploadLog, hLog}
            oLog.Close()
        Next
        oService = Nothing
    End Sub

    ''' <summary>
    ''' The front-ends that create calls, each when its own settings are filled in.
    ''' </summary>
    Private Sub StartCapture()
        ' issue 7: SIPRECManager when SIPRECUDPPort, SIPRECTLSPort or SIPRECTCPPort is set.
        oNetSapiensListner = New NetSapiensListnerClass : oNetSapiensListner.Start()
        ' TAPI has no setting of its own: the listener starts, and runs once the library takes its serial number.
        oTAPIListner = New TAPIListnerClass : oTAPIListner.Start()
        ' issue 9: HandsetMonitorClass (it fills gEnabledHandset for the Mitel worker).
        If My.Settings.MitelTunnelIPAddress.Length > 0 AndAlso My.Settings.MitelSRCIPAddress.Length > 0 Then
            oMiSslTunnelWorker = New MiSslTunnelWorkerClass : oMiSslTunnelWorker.Start()
        End If
        If My.Settings.ICPAddress.Length > 0 AndAlso My.Settings.OIGAddress.Length > 0 Then
            oMiSRCWorker = New MiSRCWorkerClass : oMiSRCWorker.Start()
        End If
    End Sub

    Private Sub StopCapture()
        If oMiSRCWorker IsNot Nothing Then oMiSRCWorker.Stop() : oMiSRCWorker = Nothing
        If oMiSslTunnelWorker IsNot Nothing Then oMiSslTunnelWorker.Stop() : oMiSslTunnelWorker = Nothing
        ' issue 9: HandsetMonitorClass.
        If oTAPIListner IsNot Nothing Then oTAPIListner.Stop() : oTAPIListner = Nothing
        If oNetSapiensListner IsNot Nothing Then oNetSapiensListner.Stop() : oNetSapiensListner = Nothing
        ' issue 7: SIPRECManager.
    End Sub

    Friend Sub RestartCapture(bNeedsRemoveMitelIni As Boolean)
        hLog.LogNormal("Reconfiguring: restarting capture.")
        StopCapture()
        oEthernetMonitor.Stop()
        If bNeedsRemoveMitelIni Then
            Dim sIniFile As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly().GetModules()(0).FullyQualifiedName) + "\\cfg\misslConfig.ini"
            If IO.File.Exists(sIniFile) Then IO.File.Delete(sIniFile)
        End If
        oEthernetMonitor.Start()
        StartCapture()
    End Sub

    Private Sub OpenLogs()
        Dim sLogPath As String = My.Settings.LoggingPath
        If sLogPath.Length = 0 Then sLogPath = gApplicationPath & "\logs\PelvoLio3\"
        IO.Directory.CreateDirectory(sLogPath)
        Dim eLevels = ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_LEVEL_TYPE.LOG_NORMAL
        If My.Settings.LoggingDebug Then eLevels = eLevels Or ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_LEVEL_TYPE.LOG_DEBUG
        Dim eOptions = ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE Or ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_TIME Or ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_MILLISECONDS
        hLog = OpenLog(sLogPath, "Service", eLevels, eOptions)
        hUploadLog = OpenLog(sLogPath, "Upload", eLevels, eOptions)
        hPostProcessLog = OpenLog(sLogPath, "PostProcess", eLevels, eOptions)
        hArchiveLog = OpenLog(sLogPath, "Archive", eLevels, eOptions)
        hRequestLog = OpenLog(sLogPath, "Request", eLevels, eOptions)
        ' Part 001's CallRecordDocumentClass logs through 001's own Main.hLog.
        ArchiveQueueUpload.Main.hLog = hLog
    End Sub

    Private Function OpenLog(sPath As String, sName As String, eLevels As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_LEVEL_TYPE, eOptions As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile.LOGFILE_OPTION_TYPE) As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile
        Dim oLog As New ArchiveQueueUpload.PelvoLio.Library.Log.LogFile
        oLog.Open(sPath, sName, "txt", My.Settings.LoggingRetentionDays, eLevels, eOptions)
        Return oLog
    End Function
End Class
