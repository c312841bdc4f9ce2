' Runs four background threads that share one stop flag and are started together by Start and
' awaited together by Stop. The upload thread sends pending call record files in parallel during a
' configured daily window, or when forced, and backs off after failures. The pending thread counts
' the waiting files. The ping thread sends a node update each minute, with the registration list
' included only when its hash changes. The software thread checks every five minutes for a newer
' client version and raises or clears an alarm. Other code can wake these loops early through
' mForceupload, mNewRecords and mForcePing.
Imports System.Threading.Tasks
Imports App.Text
Imports Aliasing

''' <summary>
''' Monitors the upload directory for new call records
''' </summary>
Public Class UploadMonitorClass

    ''' <summary>
    ''' Start replaces these four thread fields each time it runs, and Stop polls each of them until
    ''' its thread has finished.
    ''' </summary>
    Private mUploadThread As Threading.Thread = Nothing
    Private mPendingThread As Threading.Thread = Nothing
    Private mPingThread As Threading.Thread = Nothing
    Private mSoftwareCheckThread As Threading.Thread = Nothing

    ''' <summary>
    ''' Stop sets this flag and each of the four loops reads it. Every loop checks it at least once
    ''' per 100 ms sleep.
    ''' </summary>
    Private mRequestStop As Boolean = False

    ''' <summary>
    ''' Makes Run upload on its next pass regardless of the time window, and also ends its backoff
    ''' sleep early. Run clears it before processing.
    ''' </summary>
    Public mForceupload As Boolean = False
    ''' <summary>
    ''' Makes PingRun send an update on its next 100 ms check instead of waiting for the minute to
    ''' pass.
    ''' </summary>
    Public mForcePing As Boolean = False
    Private mNewRecords As Boolean = False
    ''' <summary>
    ''' Only PendingRun writes this field. It holds the current file count of the pending directory,
    ''' or 0 if counting failed.
    ''' </summary>
    Private mFailedUploadCount As Integer = 0
    ''' <summary>
    ''' Holds the message of a failing ProcessSingleFile. A non-empty value makes the remaining
    ''' files skip, and makes ProcessPendingFilenames throw it after the parallel pass.
    ''' </summary>
    Private mLastError As String = String.Empty

    ''' <summary>
    ''' Holds the hash of the registration list PingRun last sent. PingRun resets it on each start.
    ''' </summary>
    Public PreviousRegistrationsHash As String = StringTable.GetString2948()

    ''' <summary>
    ''' Retrieve or set a true/false value that indicates if the upload thread
    ''' should be stopped.
    ''' </summary>
    ''' <value>True to request a stop, false otherwise</value>
    ''' <returns>True if a stop has been requested, false otherwise</returns>
    Public Property RequestStop() As Boolean
        Get
            Return mRequestStop
        End Get
        Set(value As Boolean)
            mRequestStop = value
        End Set
    End Property

    ''' <summary>
    ''' Retrieve or set a true/false value that indicates that new records are pending.
    ''' This can be used to trigger a new upload to occur. Note that the uploading
    ''' thread is responsible for clearing this setting.
    ''' </summary>
    ''' <value>True if a new record is pending, false otherwise</value>
    ''' <returns>True if a new record is pending, false otherwise</returns>
    Public Property NewRecords() As Boolean
        Get
            Return mNewRecords
        End Get
        Set(value As Boolean)
            mNewRecords = value
        End Set
    End Property

    ''' <summary>
    ''' Refreshed by PendingRun about every five seconds, so the value can lag the directory by that
    ''' much.
    ''' </summary>
    Public ReadOnly Property UploadsPending() As Integer
        Get
            Return mFailedUploadCount
        End Get
    End Property

    ''' <summary>
    ''' Start the upload monitor.
    ''' </summary>
    Public Sub Start()
        Try
            ' Stops any threads from an earlier Start so that two sets never run at once. The flag
            ' is cleared afterwards because Stop leaves it True.
            [Stop]()

            mRequestStop = False

            mUploadThread = New Threading.Thread(AddressOf Run)
            mUploadThread.Name = StringTable.GetString2922()
            mUploadThread.Start()
            mUploadThread.Priority = Threading.ThreadPriority.Lowest

            mPendingThread = New Threading.Thread(AddressOf PendingRun)
            mPendingThread.Name = StringTable.PendingThreadName()
            mPendingThread.Start()
            mPendingThread.Priority = Threading.ThreadPriority.Lowest

            mPingThread = New Threading.Thread(AddressOf PingRun)
            mPingThread.Name = StringTable.PingThreadName()
            mPingThread.Start()
            mPingThread.Priority = Threading.ThreadPriority.Normal

            mSoftwareCheckThread = New Threading.Thread(AddressOf NewSoftwareAvailableRun)
            mSoftwareCheckThread.Name = StringTable.SoftwareCheckThreadName()
            mSoftwareCheckThread.Start()
            mSoftwareCheckThread.Priority = Threading.ThreadPriority.Normal

        Catch ex As Exception
            ' Logs the failure and rethrows it so the caller sees that the monitor did not start.
            Main.hUploadLog.LogNormal(StringTable.StartErrorPrefix() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Stop the upload monitor
    ''' </summary>
    Public Sub [Stop]()
        Try

            ' Only mUploadThread is cleared after stopping, so a Nothing here means the monitor is
            ' already stopped or was never started.
            If mUploadThread Is Nothing Then
                Exit Sub
            End If

            Main.hUploadLog.LogDebug(StringTable.StopRequestedMessage())
            ' Each wait below sits in its own Try. If Start failed partway, a later thread field
            ' is Nothing, and the exception stays inside that wait and does not skip the others.
            mRequestStop = True

            Try
                ' Polls every 10 ms. The wait ends only after the thread has finished its current
                ' iteration and seen the flag.
                While mSoftwareCheckThread.ThreadState <> Threading.ThreadState.Stopped
                    Threading.Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try
            Try
                While mPingThread.ThreadState <> Threading.ThreadState.Stopped
                    Threading.Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try
            Try
                While mUploadThread.ThreadState <> Threading.ThreadState.Stopped
                    Threading.Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try
            Try
                While mPendingThread.ThreadState <> Threading.ThreadState.Stopped
                    Threading.Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try
            ' Clearing this field is what the guard at the top of Stop tests, so a repeated Stop
            ' returns at once.
            mUploadThread = Nothing
        Catch ex As Exception
            Main.hUploadLog.LogNormal(StringTable.StopErrorPrefix() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' This is where the action takes place
    ''' </summary>
    Public Sub Run()
        ' rc is the number of files that left disk in the last pass. fc counts consecutive failed
        ' passes, capped at 3. ue marks that the current pass failed.
        Dim rc As Integer = 0
        Dim fc As Integer = 0
        Dim ue As Boolean = False

        Try

            Main.hUploadLog.LogDebug(StringTable.UploadThreadStartedMessage())

            While Not mRequestStop

                ue = False

                ' The flags are cleared before processing, so records that arrive during the pass
                ' set them again and can trigger another pass.
                If IsCurrentlyUploadTime() OrElse mForceupload Then
                    mForceupload = False
                    mNewRecords = False
                    Try
                        rc = ProcessPendingFilenames()
                        ' A successful pass resets the backoff and clears the upload alarm.
                        fc = 0
                        Main.gAlarms.Clear(StringTable.UploadAlarmKey())
                    Catch ex As Exception
                        ue = True
                        rc = 0
                        Main.gAlarms.Set(StringTable.UploadAlarmKey(), StringTable.UploadFailedAlarmPrefix() & ex.Message, 2)
                        fc += 1
                        ' The cap keeps the backoff at five minutes no matter how many passes fail
                        ' in a row.
                        If fc > 3 Then
                            fc = 3
                        End If
                    End Try
                Else
                    rc = 0
                End If

                'Sleep so if there aren't any upload opportunities, we aren't using system resources scanning for them constantly
                If rc = 0 Then
                    Dim st As TimeSpan = New TimeSpan(0)
                    ' The sleep length is counted in 100 ms ticks. fc of 0 or 1 gives 1 minute, or
                    ' 600 ticks. fc of 2 gives 3 minutes, or 1800 ticks. fc of 3 gives 5 minutes,
                    ' or 3000 ticks.
                    If fc <= 1 Then st = TimeSpan.FromMinutes(1)
                    If fc = 2 Then st = TimeSpan.FromMinutes(3)
                    If fc >= 3 Then st = TimeSpan.FromMinutes(5)
                    For i As Integer = 1 To CInt(st.TotalSeconds * 10)
                        If mRequestStop Then Exit For
                        If mForceupload Then Exit For
                        ' New records cut the sleep short only inside the window and only after a
                        ' pass that did not fail, so a failure keeps its backoff.
                        If mNewRecords AndAlso IsCurrentlyUploadTime() AndAlso Not ue Then Exit For
                        Threading.Thread.Sleep(100)
                    Next
                End If

            End While

            Main.hUploadLog.LogDebug(StringTable.UploadThreadStoppedMessage())
        Catch tex As Threading.ThreadAbortException
        Catch ex As Exception
            Main.hUploadLog.LogNormal(StringTable.UploadThreadErrorPrefix() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
    End Sub

    ''' <summary>
    ''' Parses the start and stop settings on every call and uses only their time of day. When start
    ''' is at or before stop, the window includes both ends. Otherwise the window wraps past
    ''' midnight: with start 22:00 and stop 06:00, the times 23:30 and 05:59 are true, while 06:00
    ''' and 12:00 are false. A parse failure is logged and rethrown. Run's outer handler catches it,
    ''' which ends the upload thread.
    ''' </summary>
    Public Shared Function IsCurrentlyUploadTime() As Boolean
        Try
            If Date.Parse(SettingsAccess.Settings.UploadTimeStart).TimeOfDay <= Date.Parse(SettingsAccess.Settings.UploadTimeStop).TimeOfDay Then
                If Now.TimeOfDay >= Date.Parse(SettingsAccess.Settings.UploadTimeStart).TimeOfDay Then
                    If Now.TimeOfDay <= Date.Parse(SettingsAccess.Settings.UploadTimeStop).TimeOfDay Then
                        Return True
                    End If
                End If
                Return False
            Else
                If Now.TimeOfDay >= Date.Parse(SettingsAccess.Settings.UploadTimeStart).TimeOfDay OrElse Now.TimeOfDay < Date.Parse(SettingsAccess.Settings.UploadTimeStop).TimeOfDay Then
                    Return True
                End If
                Return False
            End If
        Catch ex As Exception
            Main.hUploadLog.LogNormal(StringTable.UploadTimeErrorPrefix() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Get the list of files to process and have them uploaded. Returns number of files processed.
    ''' </summary>
    ''' <returns>Number of files no longer present after processing</returns>
    Private Function ProcessPendingFilenames() As Integer
        Dim pu() As String = Nothing
        Try

            ' The pass is refused when the domain or username is empty or equals either of two
            ' fixed StringTable values. It raises a level 3 alarm and returns 0, so Run sleeps
            ' without counting a failure.
            If (SettingsAccess.Settings.UploadDomainName.Length = 0 OrElse SettingsAccess.Settings.UploadDomainName = StringTable.GetString1452() OrElse SettingsAccess.Settings.UploadDomainName = StringTable.GetString1453()) OrElse _
               (SettingsAccess.Settings.UploadUsername.Length = 0 OrElse SettingsAccess.Settings.UploadUsername = StringTable.GetString1454() OrElse SettingsAccess.Settings.UploadUsername = StringTable.GetString1455()) Then

                Main.gAlarms.Set(StringTable.GetText1884(), StringTable.GetText1885(), 3)
                Return 0
            End If

            ' Requests file names matching the record pattern from the pending directory, with a
            ' limit argument of 128.
            pu = GetOldestFilenames(Main.gApplicationPath & StringTable.LocalizedString2330(), StringTable.CachedString67(), 128)
            If pu Is Nothing OrElse pu.Length = 0 Then
                Return 0
            End If

            Dim st As DateTime = DateTime.UtcNow()
            ' Cleared before the pass so that an error from the previous pass does not make every
            ' file skip.
            mLastError = String.Empty
            Dim pOpt As New ParallelOptions With {.MaxDegreeOfParallelism = GetConcurrentUploadThreads()}
            Parallel.ForEach(pu, pOpt,
                Sub(cf As String)
                    ProcessSingleFile(cf)
                End Sub)

        Catch ex As Exception
            Main.hUploadLog.LogNormal(StringTable.ProcessPendingErrorPrefix() & ex.Message & StringTable.CachedString59())
            Throw
        End Try
        ' Thrown outside the Try, so it is not logged again here. Run turns it into an alarm and a
        ' backoff step.
        If mLastError.Length > 0 Then Throw New System.Exception(mLastError)

        Try
            Dim fc As Integer = 0
            ' Files that were deleted or moved count as processed. Files left in place by an
            ' unrecognised upload result do not. For example, if 120 of 128 files are gone, the
            ' function returns 120 and Run loops without sleeping.
            For Each ut As String In pu
                If Not IO.File.Exists(ut) Then
                    fc += 1
                End If
            Next
            Return fc
        Catch ex As Exception
            Main.hUploadLog.LogNormal(StringTable.ProcessPendingErrorPrefix() & ex.Message & StringTable.CachedString59())
            Throw
        End Try

    End Function

    Private Sub ProcessSingleFile(cf As String)
        Try
            Dim cd As New CallRecordDocumentClass

            ' Once a stop is requested or another file has failed, this file is left in place for
            ' a later pass.
            If RequestStop Then Exit Sub
            If mLastError.Length > 0 Then Exit Sub

            Try
                ' A record that fails to load is deleted, together with its companion file of the
                ' same base name. The method then returns without setting mLastError, so one bad
                ' file does not fail the pass, and its absence counts as processed.
                cd.Load(cf)
            Catch ex As Exception
                If IO.File.Exists(cf) Then
                    Try
                        IO.File.Delete(cf)
                        Main.hUploadLog.LogNormal(StringTable.DeletedInvalidRecordPrefix() & cf & StringTable.CachedString566())
                    Catch ex2 As Exception
                        Main.hUploadLog.LogNormal(StringTable.DeleteInvalidRecordErrorPrefix() & cf & StringTable.GetString1345() & ex2.Message & StringTable.CachedString59())
                    End Try
                End If

                Dim acf As String = String.Empty
                acf = IO.Path.GetDirectoryName(cf) & StringTable.CachedString68() & IO.Path.GetFileNameWithoutExtension(cf) & StringTable.LocalizedString2367()
                If IO.File.Exists(acf) Then
                    Try
                        IO.File.Delete(acf)
                        Main.hUploadLog.LogNormal(StringTable.DeletedCompanionFilePrefix() & acf & StringTable.CachedString566())
                    Catch ex2 As Exception
                        Main.hUploadLog.LogNormal(StringTable.DeleteCompanionFileErrorPrefix() & acf & StringTable.GetString1345() & ex2.Message & StringTable.CachedString59())
                    End Try
                End If
                Exit Sub
            End Try

            Dim cn As New PelvoLioConnection
            ' Only the two success results remove the file. Any other result leaves it for a later
            ' pass without raising an error.
            Select Case cn.CallUpload(cd)
                Case PelvoLioConnection.eCallUploadResult.SuccessStoredInAccount
                    ' The file is archived only when an archive path is configured and the queue
                    ' directory holds fewer than 1000 records. Otherwise, or if the move throws,
                    ' the record is deleted.
                    If GetArchiveLocalPath().Length > 0 Then
                        If IO.Directory.GetFiles(Main.gApplicationPath & StringTable.CachedString64(), StringTable.CachedString67(), IO.SearchOption.TopDirectoryOnly).Length < 1000 Then
                            Try
                                cd.MoveToLocalArchiveQueue()
                            Catch ex As Exception
                                cd.Delete()
                            End Try
                        Else
                            cd.Delete()
                        End If
                    Else
                        cd.Delete()
                    End If
                Case PelvoLioConnection.eCallUploadResult.SuccessNotStoredInAccount
                    cd.Delete()
            End Select

        Catch ex As Exception
            ' Any other failure stops the remaining files through the checks at the top of this
            ' method and makes the pass throw.
            mLastError = ex.Message
        End Try
    End Sub


    Public Sub PendingRun()
        Dim ws As Integer = 0
        Try

            Main.hUploadLog.LogDebug(StringTable.PendingThreadStartedMessage())

            While Not mRequestStop
                Try
                    ' The count is recalculated each cycle. The inner loop waits 50 × 100 ms, so a
                    ' cycle takes about five seconds.
                    mFailedUploadCount = GetFilenameCount(Main.gApplicationPath & StringTable.LocalizedString2330(), StringTable.CachedString67())
                Catch ex As Exception
                    mFailedUploadCount = 0
                    Main.hUploadLog.LogNormal(StringTable.PendingCountErrorPrefix() & ex.Message & StringTable.CachedString59())
                End Try

                For ws = 1 To 50
                    If mRequestStop Then Exit For
                    Threading.Thread.Sleep(100)
                Next
            End While

            Main.hUploadLog.LogDebug(StringTable.PendingThreadStoppedMessage())
        Catch ex As Exception
            Main.hUploadLog.LogNormal(StringTable.PendingThreadErrorPrefix() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
    End Sub


    Public Sub PingRun()
        Dim lp As Date = Date.MinValue

        ' The hash is reset so that the first ping after each start sends the registrations
        ' whenever their hash differs from this initial value.
        PreviousRegistrationsHash = StringTable.GetString2948()

        Try

            Main.hUploadLog.LogDebug(StringTable.PingThreadStartedMessage())

            While Not mRequestStop
                ' A ping is due when forced, when the clock reaches lp, or when lp is more than 60
                ' s from now. The last case catches a clock moved backwards: with lp at 10:01 and
                ' the clock reset to 09:50, the gap is 660 s, so a ping is sent.
                If mForcePing OrElse Date.Compare(DateTime.UtcNow(), lp) >= 0 OrElse Math.Abs(DateDiff(DateInterval.Second, DateTime.UtcNow(), lp)) > 60 Then
                    mForcePing = False
                    ' Schedules the next ping one minute ahead, even if this attempt fails below.
                    lp = DateTime.UtcNow().AddMinutes(1)
                    Try
                        Dim nrh As String = String.Empty
                        Dim allReg As RegistrationsClass.RegistrationClass() = Nothing
                        If Main.oRegistrations IsNot Nothing Then
                            allReg = Main.oRegistrations.CurrentList()
                            If allReg Is Nothing OrElse allReg.Length = 0 Then
                                nrh = String.Empty
                            Else
                                nrh = HashWithoutExpires(allReg)
                            End If
                        End If
                        ' The full list is sent only when its hash changed. Otherwise Nothing is
                        ' sent. The hash is stored only after a call that does not throw, so a
                        ' failed send is retried a minute later.
                        If allReg IsNot Nothing AndAlso nrh <> PreviousRegistrationsHash Then
                            PelvoLioConnection.RecordingNodeUpdate(allReg)
                            PreviousRegistrationsHash = nrh
                        Else
                            PelvoLioConnection.RecordingNodeUpdate(Nothing)
                        End If
                    Catch ex As Exception
                    End Try
                End If
                Threading.Thread.Sleep(100)
            End While

            Main.hUploadLog.LogDebug(StringTable.PingThreadStoppedMessage())

        Catch ex As Exception
            Main.hUploadLog.LogNormal(StringTable.PingThreadErrorPrefix() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try

    End Sub


    Public Sub NewSoftwareAvailableRun()
        Dim lp As Date = Date.MinValue

        Try

            Main.hUploadLog.LogDebug(StringTable.SoftwareCheckThreadStartedMessage())

            While Not mRequestStop
                ' Uses the same due test as PingRun, with a five-minute interval and a 300 s
                ' clock-jump limit.
                If Date.Compare(DateTime.UtcNow(), lp) >= 0 OrElse Math.Abs(DateDiff(DateInterval.Second, DateTime.UtcNow(), lp)) > 300 Then
                    lp = DateTime.UtcNow().AddMinutes(5)
                    Try
                        ' Builds the running version from Major, Minor and Build, joined by a
                        ' StringTable separator, and compares it as a System.Version against the
                        ' server's.
                        Dim cs As String = Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString() & StringTable.CachedString59() _
                                            & Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString() & StringTable.CachedString59() _
                                            & Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build.ToString()
                        Dim cn As PelvoLioConnection.ClientSoftwareResponseClass = PelvoLioConnection.GetLatestClientSoftwareDetails()
                        ' System.Version compares component by component, so 2.10.0 is newer than
                        ' 2.9.5. A newer version raises a level 5 alarm carrying the download URL.
                        ' A parse or network failure leaves the alarm unchanged.
                        If New Version(cn.version) > New Version(cs) Then
                            Main.gAlarms.Set(StringTable.NewSoftwareAlarmKey(), StringTable.NewSoftwareAlarmPrefix() & cn.version & StringTable.NewSoftwareAlarmSuffix(), 5, cn.downloadurl)
                        Else
                            Main.gAlarms.Clear(StringTable.NewSoftwareAlarmKey())
                        End If
                    Catch ex As Exception
                    End Try
                End If
                Threading.Thread.Sleep(100)
            End While

            Main.hUploadLog.LogDebug(StringTable.SoftwareCheckThreadStoppedMessage())

        Catch ex As Exception
            Main.hUploadLog.LogNormal(StringTable.SoftwareCheckThreadErrorPrefix() & ex.Message & StringTable.CachedString58() & ex.StackTrace & StringTable.CachedString59())
        End Try
    End Sub

End Class
