''' <summary>
''' Runs a background thread that checks, about every ten seconds, whether the drive roots of the
''' logging path and the local archive path from the settings exist. Missing roots raise or refresh
''' one named alarm through gAlarms at priority 2 with a three-day acknowledge duration. That alarm
''' is cleared once all roots are found again. Start stops any running thread before creating a new
''' one, and Stop signals through RequestStop and waits for the thread to end.
''' </summary>
Public Class HardDriveMonitorClass
    Private mThread As Threading.Thread = Nothing
    Private Property RequestStop As Boolean = False


    Public Sub Start()
        Try
            [Stop]()
            RequestStop = False
            mThread = New Threading.Thread(AddressOf Run)
            mThread.Name = App.Text.StringTable.CachedString136()
            mThread.Start()
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString137() & ex.Message & App.Text.StringTable.CachedString58() & ex.StackTrace & App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Sub

    Public Sub [Stop]()
        Try
            If mThread Is Nothing Then Return
            hLog.LogDebug(App.Text.StringTable.CachedString138())
            RequestStop = True
            Try
                ' Run checks RequestStop between its 100 ms sleeps, so this 10 ms poll normally
                ' ends within about a tenth of a second. Errors while waiting are swallowed so
                ' that mThread is still cleared.
                Do Until mThread.ThreadState = Threading.ThreadState.Stopped
                    System.Threading.Thread.Sleep(10)
                Loop
            Catch ex As Exception

            End Try
            mThread = Nothing
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString139() & ex.Message & App.Text.StringTable.CachedString58() & ex.StackTrace & App.Text.StringTable.CachedString59())
            Throw
        End Try
    End Sub

    Public Sub Run()
        Try
            hLog.LogDebug(App.Text.StringTable.CachedString141())
            Do Until RequestStop
                Dim NotFoundDrives As New List(Of String)
                For Each sDrive In New String() {Aliasing.SettingsAccess.Settings.LoggingPath, Aliasing.SettingsAccess.Settings.ArchiveLocalPath}
                    If sDrive.Length > 0 Then
                        Try
                            Dim sRoot As String = System.IO.Path.GetPathRoot(sDrive)
                            ' Paths on the same drive share a root, so two settings on a missing
                            ' D:\ give one entry and the single-drive message.
                            If Not NotFoundDrives.Contains(sRoot) Then
                                If Not System.IO.Directory.Exists(sRoot) Then
                                    NotFoundDrives.Add(sRoot)
                                End If
                            End If
                        Catch ex As Exception
                            ' When the root cannot be worked out, the raw setting is reported
                            ' instead, so a malformed path still raises the alarm.
                            If Not NotFoundDrives.Contains(sDrive) Then NotFoundDrives.Add(sDrive)
                        End Try
                    End If
                Next

                If gAlarms IsNot Nothing Then
                    ' Clearing on a clean pass removes the alarm as soon as the drives return.
                    ' Setting it on each failing pass refreshes the text but keeps any
                    ' acknowledgement suspension in place.
                    If NotFoundDrives.Count = 0 Then
                        gAlarms.Clear(App.Text.StringTable.CachedString142())
                    ElseIf NotFoundDrives.Count = 1 Then
                        gAlarms.Set(App.Text.StringTable.CachedString142(), App.Text.StringTable.CachedString143() & NotFoundDrives(0) & App.Text.StringTable.CachedString144(), 2, TimeSpan.FromDays(3))
                    Else
                        gAlarms.Set(App.Text.StringTable.CachedString142(), App.Text.StringTable.CachedString145() & String.Join(App.Text.StringTable.CachedString146(), NotFoundDrives.ToArray) & App.Text.StringTable.CachedString147(), 2, TimeSpan.FromDays(3))
                    End If
                End If
                ' A hundred sleeps of 100 ms give the ten-second interval while still answering a
                ' stop request within one sleep.
                For X = 1 To 100
                    If RequestStop Then Exit For
                    Threading.Thread.Sleep(100)
                Next
            Loop
            hLog.LogDebug(App.Text.StringTable.CachedString148())
        Catch ex As Exception
            hLog.LogNormal(App.Text.StringTable.CachedString149() & ex.Message & App.Text.StringTable.CachedString58() & ex.StackTrace & App.Text.StringTable.CachedString59())
        End Try
    End Sub

End Class
