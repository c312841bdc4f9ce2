Public Class ServerRequestUploadMonitorClass

    Private mThread As System.Threading.Thread = Nothing

    'Request that the server status changed monitor thread stop
    Private mRequestStop As Boolean = False
    Public Property RequestStop() As Boolean
        Get
            Return mRequestStop
        End Get
        Set(ByVal value As Boolean)
            mRequestStop = value
        End Set
    End Property

    'Request that the thread check immediately
    Private mRequestForceCheck As Boolean = False
    Public Property RequestForceCheck() As Boolean
        Get
            Return mRequestForceCheck
        End Get
        Set(ByVal value As Boolean)
            mRequestForceCheck = value
        End Set
    End Property

    Public Sub Start()
        Try

            'Stop any currently running threads
            Call [Stop]()

            'Clear the stop flag
            mRequestStop = False

            'Start a new thread
            mThread = New System.Threading.Thread(AddressOf Run)
            mThread.Name = "Server Request Upload Monitor"
            mThread.Start()

            'Set the priority of this thread so that we don't starve other threads in the service
            mThread.Priority = System.Threading.ThreadPriority.Lowest

        Catch ex As Exception
            hRequestLog.LogNormal("Error starting server request upload thread: " & ex.Message & vbCrLf)
            Throw
        End Try
    End Sub

    Public Sub [Stop]()
        Try

            'BUG fix - we are leaking threads on stopping services, try to make sure
            If IsNothing(mThread) Then Exit Sub
            hRequestLog.LogDebug("Stopping server request monitor thread")

            'Request that the thread stop
            mRequestStop = True

            'Wait for the thread to exit
            Try
                ' Blocks the caller until Run exits. Run checks the stop flag every 20ms while
                ' waiting, but an upload already in progress finishes first.
                While mThread.ThreadState <> System.Threading.ThreadState.Stopped
                    System.Threading.Thread.Sleep(10)
                End While
            Catch ex As Exception
                'BUG fix - fixing a thread leak that happens when the service stops
            End Try

            ' Cleared so later calls to Stop return at once.
            mThread = Nothing


        Catch ex As Exception
            hRequestLog.LogNormal("Error stopping server request upload thread: " & ex.Message & vbCrLf)
            Throw
        End Try
    End Sub

    Public Sub Run()
        Try
            hRequestLog.LogDebug("In server request upload monitor thread")


            'Create the request results folder
            If Not IO.Directory.Exists(gApplicationPath & "Requests\Request Results\") Then IO.Directory.CreateDirectory(gApplicationPath & "Requests\Request Results\")

            'Upload pending request results (mainly diagnostics)
            While mRequestStop = False
                Try

                    Dim RequestResultFiles() As String = IO.Directory.GetFiles(gApplicationPath & "Requests\Request Results\", "*.xml*", IO.SearchOption.TopDirectoryOnly)
                    For Each RequestResultFile As String In RequestResultFiles
                        ' GetFiles also returns names with extra text after .xml. The name is
                        ' lowercased, so only files containing "request result", a number and
                        ' ".xml" in any case are processed.
                        If System.Text.RegularExpressions.Regex.IsMatch(RequestResultFile.ToLower(), "request result \d+\.xml") = True Then

                            Try

                                'Try and deserialize the result file
                                Dim oRequestResultTask As New RecordingNodeTaskResultClass
                                Try
                                    oRequestResultTask.Read(RequestResultFile)
                                Catch
                                    'Invalid formed request - remove request
                                    IO.File.Delete(RequestResultFile)
                                    ' Rethrown after deleting so the outer handler logs it and
                                    ' applies the 30-second wait.
                                    Throw
                                End Try

                                Dim oAPIClient As New PelvoLioConnection

                                'Upload any attachments
                                For Each oAttachment In oRequestResultTask.Attachments
                                    oAPIClient.UploadDiagnosticFile(oRequestResultTask.ID, oAttachment.Key, oAttachment.Value)
                                Next

                                'Now that we're done with the task file, delete it
                                oRequestResultTask.DeleteAttachments()
                                IO.File.Delete(RequestResultFile)

                            Catch ex As Exception
                                hRequestLog.LogNormal("Error executing request upload: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
                                'Wait 30 seconds before trying anything else
                                For iSleepLoop As Integer = 1 To 30 * 50
                                    If mRequestStop = True Then Exit For
                                    System.Threading.Thread.Sleep(20)
                                Next
                                ' Remaining files are left until the next pass, which rescans the
                                ' folder. A file whose upload failed is still there and is tried
                                ' again from the start.
                                Exit For
                            End Try

                            If mRequestStop = True Then Exit For

                        End If
                    Next

                Catch ex As Exception
                    hRequestLog.LogNormal("Error running request result upload thread: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
                End Try

                'If we've finished all tasks, wait 3 seconds before checking again, but check every 20ms for thread termination
                For iSleepLoop As Integer = 1 To 60 * 2.5
                    If mRequestStop = True Then Exit For
                    ' The flag is cleared as it is read, so one force request shortens only one
                    ' wait. The whole wait is 150 passes of 20ms, about 3 seconds.
                    If mRequestForceCheck = True Then mRequestForceCheck = False : Exit For
                    System.Threading.Thread.Sleep(20)
                Next
            End While

        Catch ex As Threading.ThreadAbortException
            'This exception is expected - ignore
        Catch ex As Exception
            hRequestLog.LogNormal("Error running request result upload thread: " & ex.Message & vbCrLf & ex.StackTrace & vbCrLf)
        Finally
            hRequestLog.LogDebug("Server request upload monitor thread has stopped")
        End Try
    End Sub

End Class
