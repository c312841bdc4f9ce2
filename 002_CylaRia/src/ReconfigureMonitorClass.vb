''' <summary>
''' Restarts the capture side (ReConfigureFunction) on its own thread when ReconfigureRequested is set,
''' for example by the Wireshark monitor when Wireshark exits.
''' </summary>
Public Class ReconfigureMonitorClass
    Inherits MonitorThreadClass

    Public Property ReconfigureRequested As Boolean = False

    Public Sub New()
        MyBase.New("ReconfigureMonitor")
    End Sub

    Protected Overrides Sub Poll()
        If Not ReconfigureRequested Then Return
        ReconfigureRequested = False
        Try
            ReConfigureFunction(False)
        Catch ex As Exception
            hLog.LogNormal("ReconfigureMonitor: reconfigure failed: " & ex.Message)
        End Try
    End Sub
End Class
