Public Class StartupForm
  Dim mTimerRunning As Boolean = False
  Dim mBaloonLastDisplayed As Date = Date.MinValue
  Dim LastNotifyIconName As String = String.Empty

#Region "Form Events"

  Private Sub StartupForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
    Try
      NotifyIcon1.Visible = False
      NotifyIcon1.Dispose()
      Application.Exit()
    Catch ex As Exception
    End Try
  End Sub

  Private Sub StartupForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    Try
      ' Hiding the icon before Dispose removes it from the tray at once, rather than leaving it
      ' until the mouse passes over it.
      NotifyIcon1.Visible = False
      NotifyIcon1.Dispose()
    Catch ex As Exception
    End Try
  End Sub


  Private Sub OptionsToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OptionsToolStripMenuItem.Click
    Try
      OptionsForm.Show()
      OptionsForm.BringToFront()
      OptionsForm.Activate()

      ' Place the cursor at the end of the text in the [Domain name for upload] box.
      OptionsForm.txtUploadDomainName.Select(OptionsForm.txtUploadDomainName.TextLength, 0)

    Catch ex As Exception
      MsgBox("::OptionsToolStripMenuItem_Click(). " & ex.Message)
    End Try
  End Sub
  Private Sub EnableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EnableToolStripMenuItem.Click
    Try
      Dim mRemoteObject As ServiceTrayInterface.TrayInterface

      ' GetObject only builds a proxy; a stopped service shows up when the property is set, and
      ' that error is ignored here.
      mRemoteObject = Activator.GetObject(GetType(ServiceTrayInterface.TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj")
      mRemoteObject.RecordingDisabled = False
    Catch ex As Exception
      ' The service is probably not responsive at the moment due to some abnormality in the program flow causing the problem.
      ' Stopping and starting the service again is the only workaround and brute-force solution to the problem.

    End Try
  End Sub
  Private Sub DisableToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DisableToolStripMenuItem.Click
    Try
      Dim mRemoteObject As ServiceTrayInterface.TrayInterface

      mRemoteObject = Activator.GetObject(GetType(ServiceTrayInterface.TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj")
      mRemoteObject.RecordingDisabled = True
    Catch ex As Exception
      ' The service is probably not responsive at the moment due to some abnormality in the program flow causing the problem.
      ' Stopping and starting the service again is the only workaround and brute-force solution to the problem.

    End Try
  End Sub

  Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
    Try
      OptionsForm.Show()
      OptionsForm.BringToFront()
      OptionsForm.Activate()

      ' Place the cursor at the end of the text in the [Domain name for upload] box.
      OptionsForm.txtUploadDomainName.Select(OptionsForm.txtUploadDomainName.TextLength, 0)

    Catch ex As Exception
      MsgBox("::NotifyIcon1_MouseDoubleClick(). " & ex.Message)
    End Try
  End Sub

  Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
    Try
      Me.Close()
    Catch ex As Exception
    End Try
  End Sub

  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    ' Update the user interface (system tray icon) from the recording service (similar to check status).
    Try
      ' Skips a poll while one is still running, so a slow call to the service is not stacked with
      ' another.
      If mTimerRunning Then Exit Try
      mTimerRunning = True
      UpdateStatusFromServer()
    Catch ex As Exception


    Finally
      ' Finally clears the flag on every exit, including a failed poll, so one exception never
      ' stops later ticks.
      mTimerRunning = False
    End Try
  End Sub

  Private Sub UpdateStatusFromServer()
    ' Update the user interface (system tray icon) from the recording service (similar to check status).
    Try

      Dim mRemoteObject As ServiceTrayInterface.TrayInterface
      mRemoteObject = Activator.GetObject(GetType(ServiceTrayInterface.TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj")

      Dim mNextActiveAlarm As ServiceTrayInterface.TrayInterface.AlarmClass = mRemoteObject.NextActiveAlarm
      Dim mNextAlarmText As String = String.Empty
      If mNextActiveAlarm Is Nothing Then
        mNextAlarmText = String.Empty
      Else

        mNextAlarmText = mNextActiveAlarm.Description
        ' The URL wins over acknowledge when both are set; NotifyIcon1_BalloonTipClicked uses the
        ' same order, so the hint matches the action.
        If mNextActiveAlarm.ClickActionURL.Length > 0 Then
          mNextAlarmText &= vbCrLf & "Click to download"
        ElseIf mNextActiveAlarm.ClickActionAcknowledgeDuration IsNot Nothing Then
          mNextAlarmText &= vbCrLf & "Click to acknowledge"
        End If
      End If

      ' Only show a baloon tip if the alarm has changed (not same as the current one).
      If mNextActiveAlarm IsNot Nothing Then
        ' Tag holds the exact text last shown, including the "Click to" line, so a balloon appears
        ' once per new alarm text, and again if only its click action changes.
        If NotifyIcon1.Tag Is Nothing OrElse CStr(NotifyIcon1.Tag) <> mNextAlarmText Then
          ' This is a new alarm - display the text.
          NotifyIcon1.BalloonTipIcon = ToolTipIcon.Error
          NotifyIcon1.BalloonTipTitle = "PelvoLio Alarm"
          NotifyIcon1.BalloonTipText = mNextAlarmText
          NotifyIcon1.ShowBalloonTip(5)
          mBaloonLastDisplayed = Now

          NotifyIcon1.Tag = mNextAlarmText
          ' Depends on the service's alarm wording; the check on Visible keeps the form from being
          ' shown again on top of itself.
          If mNextAlarmText.Contains("username/password must be configured") = True AndAlso OptionsInitialForm.Visible = False Then
            ' Once per installation, at the moment of first alarm, show the option form to configure account, upload server username/password
            OptionsInitialForm.Show()
            OptionsInitialForm.BringToFront()
            OptionsInitialForm.Activate()
          End If

          ' Leaves the status text and menu for the next tick, 1 second later, when Tag matches
          ' and this branch is skipped.
          Exit Sub
        End If

      Else
        ' No active alarm - erase baloon text if it isn't done already.
        If Not NotifyIcon1.Tag Is Nothing AndAlso CStr(NotifyIcon1.Tag).Length > 0 Then
          ' Hiding and reshowing the icon takes down a balloon that is still on screen.
          NotifyIcon1.Visible = False
          NotifyIcon1.BalloonTipIcon = ToolTipIcon.None
          NotifyIcon1.BalloonTipTitle = String.Empty
          NotifyIcon1.BalloonTipText = String.Empty
          mBaloonLastDisplayed = Date.Now()
          ' An empty Tag means "no alarm" to IconFlashTimer_Tick and NotifyIcon1_MouseMove; a Tag
          ' of Nothing means the same.
          NotifyIcon1.Tag = String.Empty
          NotifyIcon1.Visible = True
          Exit Sub
        End If
      End If

      ' Make the options and about menu items visible.
      If OptionsToolStripMenuItem.Visible = False Then
        OptionsToolStripMenuItem.Visible = True
      End If
      If AboutToolStripMenuItem.Visible = False Then
        AboutToolStripMenuItem.Visible = True
      End If

      ' Update the NotifyIcon text.
      Dim mTrayText As String
      If mRemoteObject.RecordingDisabled = True Then
        EnableToolStripMenuItem.Visible = True
        DisableToolStripMenuItem.Visible = False
        ' IconFlashTimer_Tick looks for "recording disabled" in this text to pick the restricted
        ' icon, so rewording it breaks the icon.
        mTrayText = "Recording Disabled" & vbCrLf
      Else
        EnableToolStripMenuItem.Visible = False
        DisableToolStripMenuItem.Visible = True
        mTrayText = String.Empty
      End If
      Dim mCallsCurrentlyRecording As Integer = 0
      mCallsCurrentlyRecording = mRemoteObject.CallsCurrentlyRecording
      ' Nothing is shown for zero calls in progress, but the calls-today line is always shown,
      ' even at 0.
      If mCallsCurrentlyRecording <> 0 Then
        If mCallsCurrentlyRecording = 1 Then
          mTrayText &= mCallsCurrentlyRecording.ToString() & " call in progress" & vbCrLf
        Else
          ' Numbers are grouped with a comma (1234 shows as "1,234"), and 0 shows as "0".
          mTrayText &= mCallsCurrentlyRecording.ToString("###,##0") & " calls in progress" & vbCrLf
        End If
      End If
      Dim mCallsToday As Integer = 0
      mCallsToday = mRemoteObject.CallsToday
      If mCallsToday = 1 Then
        mTrayText &= mCallsToday.ToString() & " call today"
      Else
        mTrayText &= mCallsToday.ToString("###,###,###,##0") & " calls today"
      End If
      Dim mUploadsPending As Integer = 0
      mUploadsPending = mRemoteObject.UploadsPending
      If mUploadsPending <> 0 Then
        If mUploadsPending = 1 Then
          mTrayText &= vbCrLf & mUploadsPending.ToString() & " upload pending"
          If mRemoteObject.UploadsIsPaused Then mTrayText &= " (paused)"
        Else
          mTrayText &= vbCrLf & mUploadsPending.ToString("###,###,###,##0") & " uploads pending"
          If mRemoteObject.UploadsIsPaused Then mTrayText &= " (paused)"
        End If
      End If
      ' The tray text holds at most 63 characters.
      If mTrayText.Length > 63 Then mTrayText = mTrayText.Substring(0, 63)
      NotifyIcon1.Text = mTrayText

    Catch ex As System.Runtime.Remoting.RemotingException
      ' No connection to the service - no active connection.
      EnableToolStripMenuItem.Visible = False
      DisableToolStripMenuItem.Visible = False
      OptionsToolStripMenuItem.Visible = False
      AboutToolStripMenuItem.Visible = False

      ' Display the baloon tip that the service has stopped. - If not already displayed.
      If NotifyIcon1.Tag Is Nothing OrElse CStr(NotifyIcon1.Tag) <> ("The service is currently stopped") Then
        ' This is a new alarm - display the text.
        NotifyIcon1.BalloonTipIcon = ToolTipIcon.Error
        NotifyIcon1.BalloonTipTitle = "PelvoLio Alarm"
        NotifyIcon1.BalloonTipText = "The service is currently stopped"
        NotifyIcon1.ShowBalloonTip(5)
        mBaloonLastDisplayed = Now

        NotifyIcon1.Tag = "The service is currently stopped"

      End If

    Catch ex As Exception
      ' Catch all uncaught errors.


    End Try
  End Sub

  Private Sub NotifyIcon1_MouseMove(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseMove
    Try
      If NotifyIcon1 Is Nothing Then Exit Sub
      If NotifyIcon1.Tag Is Nothing Then Exit Sub
      ' Reshows the balloon only after more than 5 seconds. For example, shown at 12:00:00, a move
      ' at 12:00:04 does nothing and one at 12:00:06 reshows it. Math.Abs lets a clock set
      ' backwards still reshow.
      If CStr(NotifyIcon1.Tag).Length > 0 And (Math.Abs(DateDiff(DateInterval.Second, mBaloonLastDisplayed, Date.Now())) > 5) Then
        ' Reshow the baloon tip.
        NotifyIcon1.BalloonTipIcon = ToolTipIcon.Error
        NotifyIcon1.BalloonTipTitle = "PelvoLio Alarm"
        NotifyIcon1.BalloonTipText = CStr(NotifyIcon1.Tag)
        NotifyIcon1.ShowBalloonTip(5)
        mBaloonLastDisplayed = Date.Now()
        If OptionsForm.Visible = True Then OptionsForm.Activate()
      ElseIf CStr(NotifyIcon1.Tag).Length = 0 Then
        NotifyIcon1.BalloonTipIcon = ToolTipIcon.None
        NotifyIcon1.BalloonTipTitle = String.Empty
        NotifyIcon1.BalloonTipText = String.Empty
      End If

    Catch ex As Exception
    End Try
  End Sub

  Private Sub IconFlashTimer_Tick(sender As Object, e As EventArgs) Handles IconFlashTimer.Tick
    Try
      ' Activate icon flash on every second Timer tick.
      If NotifyIcon1 Is Nothing Then Exit Sub
      If NotifyIcon1.Tag Is Nothing Then NotifyIcon1.Tag = String.Empty

      Dim mTagText As String = CStr(NotifyIcon1.Tag).ToLower
      If mTagText = "" Then
        ' No alarm present.
        If NotifyIcon1.Text.ToLower.Contains("recording disabled") = True Then
          NotifyIcon1.Icon = My.Resources.Network_Hard_Drive_Restricted
          LastNotifyIconName = "Disabled"
        Else
          ' The normal icon is only set when it changes, not every 500 ms.
          If LastNotifyIconName <> "Normal" Then
            NotifyIcon1.Icon = My.Resources.Network_Hard_Drive
            LastNotifyIconName = "Normal"
          End If
        End If
      Else
        ' There is an alarm - Toggle the icon on each flash (ERROR icon)
        If LastNotifyIconName = "Error" Then
          NotifyIcon1.Icon = My.Resources.Network_Hard_Drive
          LastNotifyIconName = "Normal"
        Else
          NotifyIcon1.Icon = My.Resources.Network_Hard_Drive_Error
          LastNotifyIconName = "Error"
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub

  Private Sub StartupForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try
      ' GetValue gives Nothing when the key itself is missing; a missing value under an existing
      ' key returns the default True instead. If the write fails, the outer Catch exits the
      ' application.
      If My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PelvoLio\VoIPRecordingClient", "ShowSystemTray", True) Is Nothing Then
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PelvoLio\VoIPRecordingClient", "ShowSystemTray", True)
      End If

      If Environment.GetCommandLineArgs.Length >= 2 Then
        If Environment.GetCommandLineArgs(1).ToLower = "-stop" Then
          ' We have been asked to close down the application (there may be more than one instance of the program running due to number of instability in the program).
          Dim mCurrentProcessId As Integer = Process.GetCurrentProcess.Id
          For Each mProcess As Process In Process.GetProcesses
            ' Reading another process's module can throw; that process is skipped and the loop
            ' goes on.
            Try
              ' Matches on the executable file name only, so any process with the same file name
              ' is killed.
              If mProcess.MainModule.ModuleName.ToLower = IO.Path.GetFileName(Application.ExecutablePath).ToLower And mProcess.Id <> mCurrentProcessId Then
                ' Kill this process.
                mProcess.Kill()
              End If
            Catch

            End Try
          Next

          End
        ElseIf Environment.GetCommandLineArgs(1).ToLower = "-startup" Then
          ' If the system tray should not be shown yet, simply close the program (another instance will be
          ' opened once the user logs out and back in).
          If CBool(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\PelvoLio\VoIPRecordingClient", "ShowSystemTray", True)) = False Then
            End
          End If
        End If
      End If

      ' Show VoIP Recording system tray icon.
      NotifyIcon1.Icon = My.Resources.Network_Hard_Drive

      ' Save memory pointer for this form.
      mStartupForm = Me

    Catch ex As Exception
      ' Unable to display form - exit the application.
      Try
        Application.Exit()
      Catch
      End Try
    End Try
  End Sub



#End Region

#Region "Menu Events"
  Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
    Try
      AboutForm.Show()
      AboutForm.BringToFront()
      AboutForm.Activate()
    Catch ex As Exception
      MsgBox("::AboutToolStripMenuItem_Click(). " & ex.Message)
    End Try
  End Sub

#End Region

#Region "NotifyIcon (system tray) Events"

  Private Sub NotifyIcon1_BalloonTipClicked(sender As Object, e As EventArgs) Handles NotifyIcon1.BalloonTipClicked
    ' Act on the clicked alarm (open its link or acknowledge it at the recording service).
    Try
      Dim mRemoteObject As ServiceTrayInterface.TrayInterface
      mRemoteObject = Activator.GetObject(GetType(ServiceTrayInterface.TrayInterface), "ipc://DaldaRo/SystemTrayRemoteObj")

      ' The alarm is read again at click time, so the click acts on whichever alarm is current
      ' now, which may not be the one in the balloon.
      Dim mNextActiveAlarm As ServiceTrayInterface.TrayInterface.AlarmClass = mRemoteObject.NextActiveAlarm
      If mNextActiveAlarm IsNot Nothing Then
        If mNextActiveAlarm.ClickActionURL.Length > 0 Then
          ' Clicked baloon tip with a link
          Process.Start(mNextActiveAlarm.ClickActionURL)
        ElseIf mNextActiveAlarm.ClickActionAcknowledgeDuration IsNot Nothing Then
          ' Clicked baloon tip with acknowledge command.
          mRemoteObject.AcknowledgeAlarm(mNextActiveAlarm.Name)
        End If
      End If
    Catch ex As Exception
    End Try
  End Sub

#End Region
End Class
