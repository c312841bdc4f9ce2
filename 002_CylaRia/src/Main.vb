''' <summary>
''' The service's globals and its entry point.
''' </summary>
Public Module Main
    Public hLog As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile = Nothing
    Public hUploadLog As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile = Nothing
    Public hPostProcessLog As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile = Nothing
    Public hArchiveLog As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile = Nothing
    Public hRequestLog As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile = Nothing

    Public gAlarms As AlarmsClass = Nothing
    ''' <summary>Folder of the executable, ending with a separator.</summary>
    Public gApplicationPath As String = String.Empty
    Public gEnabledHandset As New Concurrent.ConcurrentBag(Of String)
    Public gRecordingDisabled As Boolean = False
    Public gVersion As String = String.Empty
    Public gMachineName As String = String.Empty
    Public gMachineSid As String = String.Empty
    Public gClientSoftwareVersion As String = String.Empty
    Public gCPUCoreCount As Integer = 1

    Public oMachineMonitor As MachineMonitorClass = Nothing
    Public oRegistrations As RegistrationsClass = Nothing
    Public oReconfigureMonitor As ReconfigureMonitorClass = Nothing
    Public oRequestProcessMonitor As RequestProcessMonitorClass = Nothing
    Public oEthernetMonitor As EthernetMonitor = Nothing
    Public oTAPIListner As TAPIListnerClass = Nothing
    Public oUploadMonitor As UploadMonitorClass = Nothing
    Public oRequestUploadMonitor As ServerRequestUploadMonitorClass = Nothing

    ''' <summary>The running service, for ReConfigureFunction.</summary>
    Friend oService As Main_Service = Nothing

    Public Sub Main()
        System.ServiceProcess.ServiceBase.Run(New Main_Service)
    End Sub

    ''' <summary>
    ''' TLS policy of every HTTPS request of the process: SendHttpWebRequest sets it process-wide, so it
    ''' also answers for the Mitel OIG's requests, and hands on to OIGController's own callback that it
    ''' replaces: the usual check, except that an OIG's own (commonly untrusted) certificate is taken for
    ''' that OIG's address.
    ''' </summary>
    Public Function ValidateCertificate(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return MitelOIGEngine.OIGController.ValidateRemoteCertificate(sender, certificate, chain, sslPolicyErrors)
    End Function

    ''' <summary>
    ''' Restarts the capture side after a settings change. With bNeedsRemoveMitelIni the Mitel tunnel's
    ''' configuration file is deleted first, so that the tunnel writes it again from the settings.
    ''' </summary>
    Public Sub ReConfigureFunction(bNeedsRemoveMitelIni As Boolean)
        If oService IsNot Nothing Then oService.RestartCapture(bNeedsRemoveMitelIni)
    End Sub
End Module
