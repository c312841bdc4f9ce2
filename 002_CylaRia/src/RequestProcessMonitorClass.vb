Imports System.Threading
''' <summary>
''' Runs the server's tasks (diagnostic requests) that ServerRequestDownloadMonitorClass fetched: at once when
''' RequestForceCheck is set, else every minute. The results go to "Requests\Request Results\", which
''' ServerRequestUploadMonitorClass uploads.
''' </summary>
Public Class RequestProcessMonitorClass
    Private oThread As Thread = Nothing
    Private Property RequestStop As Boolean = False
    Public Property RequestForceCheck As Boolean = False

    Public Sub Start()
        Me.Stop()
        RequestStop = False
        oThread = New Thread(AddressOf Run)
        oThread.Name = "RequestProcessMonitor"
        oThread.Start()
    End Sub

    Public Sub [Stop]()
        If oThread Is Nothing Then Return
        hRequestLog.LogDebug("RequestProcessMonitor stopping.")
        RequestStop = True
        While oThread.ThreadState <> ThreadState.Stopped
            Thread.Sleep(10)
        End While
        oThread = Nothing
    End Sub

    Private Sub Run()
        hRequestLog.LogDebug("RequestProcessMonitor thread starting.")
        Dim dNextCheckUTC As Date = Date.MinValue
        Do Until RequestStop
            If RequestForceCheck OrElse Date.UtcNow >= dNextCheckUTC Then
                RequestForceCheck = False
                dNextCheckUTC = Date.UtcNow.AddMinutes(1)
                Try
                    ProcessRequests()
                Catch ex As Exception
                    hRequestLog.LogNormal("RequestProcessMonitor: " & ex.Message)
                End Try
            End If
            Thread.Sleep(100)
        Loop
        hRequestLog.LogDebug("RequestProcessMonitor thread exiting.")
    End Sub

    Private Sub ProcessRequests()
        RecordingNodeTaskResultClass.ProcessPendingRequests()
    End Sub
End Class
