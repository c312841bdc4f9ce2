Imports System.Threading
''' <summary>
''' Restarts the capture side (ReConfigureFunction) on its own thread when ReconfigureRequested is set,
''' for example by the Wireshark monitor when Wireshark exits.
''' </summary>
Public Class ReconfigureMonitorClass
    Private oThread As Thread = Nothing
    Private Property RequestStop As Boolean = False
    Public Property ReconfigureRequested As Boolean = False

    Public Sub Start()
        Me.Stop()
        RequestStop = False
        oThread = New Thread(AddressOf Run)
        oThread.Name = "ReconfigureMonitor"
        oThread.Start()
    End Sub

    Public Sub [Stop]()
        If oThread Is Nothing Then Return
        hLog.LogDebug("ReconfigureMonitor stopping.")
        RequestStop = True
        While oThread.ThreadState <> ThreadState.Stopped
            Thread.Sleep(10)
        End While
        oThread = Nothing
    End Sub

    Private Sub Run()
        hLog.LogDebug("ReconfigureMonitor thread starting.")
        Do Until RequestStop
            If ReconfigureRequested Then
                ReconfigureRequested = False
                Try
                    ReConfigureFunction(False)
                Catch ex As Exception
                    hLog.LogNormal("ReconfigureMonitor: reconfigure failed: " & ex.Message)
                End Try
            End If
            Thread.Sleep(100)
        Loop
        hLog.LogDebug("ReconfigureMonitor thread exiting.")
    End Sub
End Class
