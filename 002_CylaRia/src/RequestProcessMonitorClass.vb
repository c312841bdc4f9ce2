''' <summary>
''' Runs the server's tasks (diagnostic requests) that ServerRequestDownloadMonitorClass fetched: at once when
''' RequestForceCheck is set, else every minute. The results go to "Requests\Request Results\", which
''' ServerRequestUploadMonitorClass uploads.
''' </summary>
Public Class RequestProcessMonitorClass
    Inherits MonitorThreadClass

    Public Property RequestForceCheck As Boolean = False
    Private dNextCheckUTC As Date = Date.MinValue

    Public Sub New()
        MyBase.New("RequestProcessMonitor")
    End Sub

    Protected Overrides ReadOnly Property Log As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile
        Get
            Return hRequestLog
        End Get
    End Property

    Protected Overrides Sub Poll()
        If Not (RequestForceCheck OrElse Date.UtcNow >= dNextCheckUTC) Then Return
        RequestForceCheck = False
        dNextCheckUTC = Date.UtcNow.AddMinutes(1)
        Try
            RecordingNodeTaskResultClass.ProcessPendingRequests()
        Catch ex As Exception
            hRequestLog.LogNormal("RequestProcessMonitor: " & ex.Message)
        End Try
    End Sub
End Class
