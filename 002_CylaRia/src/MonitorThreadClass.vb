Imports System.Threading
''' <summary>
''' The thread of the service's small monitors: Start runs Poll every 100 ms on a thread named after
''' the monitor until Stop, which waits for the thread to end.
''' </summary>
Public MustInherit Class MonitorThreadClass
    Private oThread As Thread = Nothing
    Private Property RequestStop As Boolean = False
    Private ReadOnly sName As String

    Protected Sub New(ByVal sThreadName As String)
        sName = sThreadName
    End Sub

    ''' <summary>The log of the monitor's start and stop.</summary>
    Protected Overridable ReadOnly Property Log As ArchiveQueueUpload.PelvoLio.Library.Log.LogFile
        Get
            Return hLog
        End Get
    End Property

    Protected MustOverride Sub Poll()

    Public Sub Start()
        Me.Stop()
        RequestStop = False
        oThread = New Thread(AddressOf Run)
        oThread.Name = sName
        oThread.Start()
    End Sub

    Public Sub [Stop]()
        If oThread Is Nothing Then Return
        Log.LogDebug(sName & " stopping.")
        RequestStop = True
        While oThread.ThreadState <> ThreadState.Stopped
            Thread.Sleep(10)
        End While
        oThread = Nothing
    End Sub

    Private Sub Run()
        Log.LogDebug(sName & " thread starting.")
        Do Until RequestStop
            Poll()
            Thread.Sleep(100)
        Loop
        Log.LogDebug(sName & " thread exiting.")
    End Sub
End Class
