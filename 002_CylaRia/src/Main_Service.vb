''' <summary>
''' The recording service. OnStart opens the logs and starts each part in the order they depend on
''' each other; OnStop stops them in reverse. The telephony front-ends (the capture side) start only
''' when their own settings are filled in, and ReConfigureFunction restarts them.
''' </summary>
Public Class Main_Service
    Inherits System.ServiceProcess.ServiceBase

    Private oHardDriveMonitor As HardDriveMonitorClass = Nothing
    Private oTrayChannel As Runtime.Remoting.Channels.Ipc.IpcServerChannel = Nothing
    Private oPostProcess As PostProcessClass = Nothing
    Private oArchiveMonitor As ArchiveMonitorClass = Nothing
    Private oRecordingNodeSettingsMonitor As RecordingNodeSettingsMonitorClass = Nothing
    Private oFirewallMonitor As FirewallMonitorClass = Nothing
    Private oHandsetMonitor As HandsetMonitorClass = Nothing
    Private oRequestDownloadMonitor As ServerRequestDownloadMonitorClass = Nothing
    Private oWiresharkMonitor As WiresharkMonitorClass = Nothing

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
            ' The tray app's server (ipc://DaldaRo/SystemTrayRemoteObj); its SIPREC address setter needs oMachineMonitor.
            oTrayChannel = New Runtime.Remoting.Channels.Ipc.IpcServerChannel("DaldaRo")
            Runtime.Remoting.Channels.ChannelServices.RegisterChannel(oTrayChannel, False)
            ' A type stays registered for the life of the process; the channel goes with each stop.
            If Not Runtime.Remoting.RemotingConfiguration.GetRegisteredWellKnownServiceTypes().Any(Function(oEntry) oEntry.ObjectUri = "SystemTrayRemoteObj") Then
                Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType(GetType(SystemTrayServerClass), "SystemTrayRemoteObj", Runtime.Remoting.WellKnownObjectMode.Singleton)
            End If

            ' The queues: post-processing, upload, and the local archive queue that the upload monitor counts.
            For Each sQueue As String In {App.Text.StringTable.LocalizedString2525(), App.Text.StringTable.LocalizedString2330(), App.Text.StringTable.CachedString64()}
                IO.Directory.CreateDirectory(gApplicationPath & sQueue)
            Next
            ' The request upload monitor comes first: uploads give up once it is gone or stopping.
            oRequestUploadMonitor = New ServerRequestUploadMonitorClass : oRequestUploadMonitor.Start()
            oPostProcess = New PostProcessClass : oPostProcess.Start()
            oUploadMonitor = New UploadMonitorClass : oUploadMonitor.Start()
            oArchiveMonitor = New ArchiveMonitorClass : oArchiveMonitor.Start()
            oRequestDownloadMonitor = New ServerRequestDownloadMonitorClass : oRequestDownloadMonitor.Start()
            oRecordingNodeSettingsMonitor = New RecordingNodeSettingsMonitorClass : oRecordingNodeSettingsMonitor.Start()
            oRequestProcessMonitor = New RequestProcessMonitorClass : oRequestProcessMonitor.Start()

            oHardDriveMonitor = New HardDriveMonitorClass : oHardDriveMonitor.Start()
            oFirewallMonitor = New FirewallMonitorClass : oFirewallMonitor.Start()
            oReconfigureMonitor = New ReconfigureMonitorClass : oReconfigureMonitor.Start()
            oWiresharkMonitor = New WiresharkMonitorClass : oWiresharkMonitor.Start()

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
        If oWiresharkMonitor IsNot Nothing Then oWiresharkMonitor.Stop()
        If oReconfigureMonitor IsNot Nothing Then oReconfigureMonitor.Stop()
        If oFirewallMonitor IsNot Nothing Then oFirewallMonitor.Stop()
        If oHardDriveMonitor IsNot Nothing Then oHardDriveMonitor.Stop()
        If oRequestProcessMonitor IsNot Nothing Then oRequestProcessMonitor.Stop()
        ' The request upload monitor stops first, so that uploads in progress give up.
        If oRequestUploadMonitor IsNot Nothing Then oRequestUploadMonitor.Stop()
        If oRequestDownloadMonitor IsNot Nothing Then oRequestDownloadMonitor.Stop()
        If oRecordingNodeSettingsMonitor IsNot Nothing Then oRecordingNodeSettingsMonitor.Stop()
        If oArchiveMonitor IsNot Nothing Then oArchiveMonitor.Stop()
        If oUploadMonitor IsNot Nothing Then oUploadMonitor.Stop()
        If oPostProcess IsNot Nothing Then oPostProcess.Stop()
        If oTrayChannel IsNot Nothing Then Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(oTrayChannel) : oTrayChannel = Nothing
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
        ' issue 10: NetSapiensListnerClass (it checks NetsapiensEndpointListenURL itself) and oTAPIListner.
        oHandsetMonitor = New HandsetMonitorClass : oHandsetMonitor.Start()
        ' issue 10: MiSslTunnelWorkerClass when MitelTunnelIPAddress is set, then MiSRCWorkerClass when the
        '           OIG settings (ICPAddress, OIGAddress) are set.
    End Sub

    Private Sub StopCapture()
        ' issue 10: MiSRCWorkerClass and MiSslTunnelWorkerClass stop here.
        If oHandsetMonitor IsNot Nothing Then oHandsetMonitor.Stop()
        ' issue 10: oTAPIListner and NetSapiensListnerClass stop here; issue 7: SIPRECManager.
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
