' Runs a background worker that, every 30 seconds, moves queued call-record XML files and their
' processed audio from the Archives staging folder into month-named Chilkat zip archives under the
' archive local path. Next to each zip it keeps an HTML metadata index and a plain log file, and
' later folds those side files into zips that are no longer current. Start launches the single
' worker thread and Stop raises the shared RequestStop flag, then waits for the thread to end.
' Each pass calls ArchiveCallRecords and then CheckMissingRecordings. Both use
' GetAvailableArchiveFilename to choose the target zip and one of the two AppendCallRecord
' overloads to write into files.
Imports System.IO
Imports App.Text

Public Class ArchiveMonitorClass
    ''' <summary>
    ''' Unlock code passed to Chilkat.Zip.UnlockComponent wherever a zip is opened; a False result
    ''' aborts that operation with an exception.
    ''' </summary>
    Private Const pc As String = "YOUR_CHILKAT_UNLOCK_CODE"
    Public Sub New()
        RequestStop = False
    End Sub

    Private th As System.Threading.Thread = Nothing
    ''' <summary>
    ''' Shared between threads: written by Start and Stop on the caller's thread, and read by Run
    ''' every 100 ms and by ArchiveCallRecords before each record.
    ''' </summary>
    Private m_RequestStop As Boolean
    Public Property RequestStop() As Boolean
        Get
            Return m_RequestStop
        End Get
        Set(ByVal Value As Boolean)
            m_RequestStop = Value
        End Set
    End Property
    ''' <summary>
    ''' Stop runs first so an earlier worker from this instance has ended before a new one begins.
    ''' The flag is reset afterwards because Stop leaves it True.
    ''' </summary>
    Public Sub Start()
        Try
            [Stop]()
            RequestStop = False
            th = New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf Me.Run))

            th.Name = "Archive Monitor Thread"
            th.Start()
            ' The priority is set on a thread that is already running, so the first instructions
            ' of Run execute at normal priority.
            th.Priority = System.Threading.ThreadPriority.Lowest
        Catch ex As Exception
            hArchiveLog.LogNormal("Start(): " & ex.Message & StringTable.CachedString58() & ex.StackTrace & vbNewLine)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns at once if Start was never called. Otherwise it blocks in 10 ms sleeps until the
    ''' worker reports Stopped. A pass that is under way finishes its current record and the whole
    ''' CheckMissingRecordings step first, so the wait can last as long as that work.
    ''' </summary>
    Public Sub [Stop]()
        Try
            If th Is Nothing Then
                Exit Sub
            End If
            hArchiveLog.LogDebug("Stop()")
            RequestStop = True
            Try
                ' Errors from polling the thread state are ignored so that th is still cleared
                ' below.
                While th.ThreadState <> Threading.ThreadState.Stopped
                    Threading.Thread.Sleep(10)
                End While
            Catch ex As Exception
            End Try
            th = Nothing
        Catch ex As Exception
            hArchiveLog.LogNormal("Stop(): " & ex.Message & StringTable.CachedString58() & ex.StackTrace & vbNewLine)
            Throw
        End Try
    End Sub

    Public Sub Run()
        ' MinValue makes the first comparison true, so the first pass runs immediately.
        Dim nextSecond As DateTime = DateTime.MinValue
        Try
            hArchiveLog.LogDebug("Run()")
            ' Staging folder where CallRecord*.xml files and their audio wait to be archived.
            If Not System.IO.Directory.Exists(gApplicationPath & "Archives") Then
                System.IO.Directory.CreateDirectory(gApplicationPath & "Archives")
            End If

            While RequestStop = False
                ' The second test covers the clock moving backwards. If nextSecond is 12:00:30 and
                ' the clock jumps back to 11:00:00, the gap is 3,630 s, which is more than 30, so
                ' a pass runs and the schedule is reset.
                If DateTime.UtcNow >= nextSecond OrElse Math.Abs(DateDiff(DateInterval.Second, System.DateTime.UtcNow, nextSecond)) > 30 Then

                    ' Parallel.Invoke waits for the action and reports any exception as an
                    ' AggregateException. It is swallowed here so that one failed pass does not
                    ' end the loop.
                    If GetArchiveLocalPath.Length > 0 Then
                        Try
                            Parallel.Invoke(Sub() Me.ArchiveCallRecords())
                        Catch ex As Exception
                        End Try
                    End If

                    Try
                        ' Runs on every pass; it checks for a configured archive path itself.
                        Parallel.Invoke(Sub() Me.CheckMissingRecordings())
                    Catch ex As Exception

                    End Try

                    ' Counted from the end of the pass, so passes start 30 s after the previous
                    ' one finished, not 30 s after it started.
                    nextSecond = DateTime.UtcNow.AddSeconds(30)
                End If
                Threading.Thread.Sleep(100)
            End While
            hArchiveLog.LogDebug("Exiting Run()")
        Catch ex As Exception
            ' Only errors outside the guarded calls reach here, such as failing to create the
            ' staging folder. They end the thread after logging, and Stop then sees it Stopped.
            hArchiveLog.LogNormal("Thread exception: " & ex.Message & StringTable.CachedString58() & ex.StackTrace & vbNewLine)
        End Try
    End Sub

    Private Sub ArchiveCallRecords()
        Try
            If GetArchiveLocalPath.Length = 0 Then Exit Sub
            Dim CallRecordList() As String = Nothing
            ' The limit argument is 1024. Element 0 is treated as the record that decides which
            ' archive is chosen.
            CallRecordList = GetOldestFilenames(gApplicationPath & "Archives", "CallRecord*.xml", 1024)
            If CallRecordList Is Nothing OrElse CallRecordList.Length = 0 Then Exit Sub

            Dim tempCallRecord As New CallRecordDocumentClass
            Dim ReadyWavSize As Long = 0

            ' Element 0's audio size picks an archive that can hold it. If that record can't be
            ' loaded or its audio file is missing, the record and its XML are deleted and the pass
            ' ends, so one broken record can't block the queue.
            Try
                tempCallRecord.Load(CallRecordList(0))
                ReadyWavSize = (New System.IO.FileInfo(System.IO.Path.GetDirectoryName(CallRecordList(0)) & "\" & tempCallRecord.ProcessedAudioFilename)).Length

            Catch exx As Exception
                tempCallRecord.Delete()
                If System.IO.File.Exists(CallRecordList(0)) Then System.IO.File.Delete(CallRecordList(0))
                Exit Sub
            End Try


            ' Both side files share the zip's base name and differ only by extension.
            Dim outputFilename As String = GetAvailableArchiveFilename(ReadyWavSize)
            Dim MetadataFile As String = System.IO.Path.GetDirectoryName(outputFilename) & "\" & System.IO.Path.GetFileNameWithoutExtension(outputFilename) & ARCHIVE_METADATA_FILE_EXTENSION
            Dim LogFile As String = System.IO.Path.GetDirectoryName(outputFilename) & "\" & System.IO.Path.GetFileNameWithoutExtension(outputFilename) & ARCHIVE_LOG_FILE_EXTENSION
            ' Captured before the zip is created, so the size check in the loop can let the first
            ' record into a fresh archive even if it is oversized.
            Dim NewArchive As Boolean = (IO.File.Exists(outputFilename) = False)

            If IO.File.Exists(outputFilename) = False Then
                ' A new archive starts as an empty zip with a comment naming the current month,
                ' formatted "MMMM yyyy" in the invariant culture. The HTML skeleton and the log
                ' header are created with it.
                Using zFile As New Chilkat.Zip

                    If zFile.UnlockComponent(pc) <> True Then
                        Throw New Exception("Invalid zip component serial number")
                    End If
                    zFile.NewZip(outputFilename)
                    zFile.SetCompressionLevel(9)
                    zFile.Comment = "Archive file created on " & New DateTime(DateTime.Now.Year, DateTime.Now.Month, 1).ToString("MMMM yyyy", System.Globalization.CultureInfo.InvariantCulture)

                    Dim sBuilder As String = String.Empty

                    sBuilder = StringTable.CachedString75()
                    sBuilder &= StringTable.CachedString76()
                    ' This closing tail must be exactly the text whose length is passed to the
                    ' stream overload later. Each new row overwrites that many trailing bytes and
                    ' then rewrites the tail. The tail is ASCII, so its character count equals its
                    ' UTF-8 byte count.
                    sBuilder &= vbNewLine & "</table>" & vbNewLine & "</body>" & vbNewLine & "</html>" & vbNewLine

                    System.IO.File.WriteAllText(MetadataFile, sBuilder, System.Text.Encoding.UTF8)
                    Dim LogFileHeader As String = "Date, Message" & vbNewLine


                    System.IO.File.WriteAllText(LogFile, LogFileHeader, System.Text.Encoding.UTF8)

                    zFile.WriteZipAndClose()
                    zFile.Dispose()
                End Using
            End If

            ' The running size starts from the zip's real length on disk. It then grows by the raw
            ' audio length, not by the compressed bytes actually added.
            Dim ArchiveSize As Long = (New System.IO.FileInfo(outputFilename)).Length

            For Each s In CallRecordList
                Dim CallRecord1 As New CallRecordDocumentClass
                ' Checked before each record so Stop does not have to wait for the whole batch.
                If RequestStop Then
                    Exit For
                End If

                Try
                    CallRecord1.Load(s)
                    ' Entry path inside the zip is year, month and day of the local start time,
                    ' then the audio file name, joined by ARCHIVE_DIRECTORY_SLASH. For example, a
                    ' call on day 5 of month 3 gives a path like 0000-style year, then 03, then
                    ' 05, then the name.
                    Dim readySubPath1 As String = CallRecord1.StartDateTimeLocal.Year.ToString("0000") & ARCHIVE_DIRECTORY_SLASH & CallRecord1.StartDateTimeLocal.Month.ToString("00") & ARCHIVE_DIRECTORY_SLASH & CallRecord1.StartDateTimeLocal.Day.ToString("00") & ARCHIVE_DIRECTORY_SLASH & Path.GetFileName(CallRecord1.ProcessedAudioFilename)
                    Dim readySubPath1NoFilename As String = CallRecord1.StartDateTimeLocal.Year.ToString("0000") & ARCHIVE_DIRECTORY_SLASH & CallRecord1.StartDateTimeLocal.Month.ToString("00") & ARCHIVE_DIRECTORY_SLASH & CallRecord1.StartDateTimeLocal.Day.ToString("00")

                    ' The cutoff is the maximum size minus 20*1024*10 = 204,800 bytes. With a
                    ' 104,857,600-byte maximum the cutoff is 104,652,800. At 104,600,000 bytes, a
                    ' 60,000-byte audio file gives 104,660,000, which is at or above the cutoff,
                    ' so the loop ends and the rest wait for a later pass.
                    Dim ReadyWavSize1 As Long = (New System.IO.FileInfo(System.IO.Path.GetDirectoryName(s) & "\" & CallRecord1.ProcessedAudioFilename)).Length

                    'Add @200k to check if we are close to max and archive should be closed.
                    ' The first record always goes into a newly created archive, even when it alone exceeds the limit.
                    If ArchiveSize + ReadyWavSize1 >= GetArchiveMaxSizeBytes() - (20 * 1024 * 10) AndAlso Not (NewArchive AndAlso s Is CallRecordList(0)) Then Exit For

                    ' Uses the file-based overload, which adds the audio as a new zip entry named
                    ' readySubPath1.
                    AppendCallRecord(outputFilename, readySubPath1, System.IO.Path.GetDirectoryName(s) & "\" & CallRecord1.ProcessedAudioFilename)

                    'Update size
                    ArchiveSize += ReadyWavSize1

                    Dim sMetadata As String = String.Empty

                    ' Builds one HTML table row. Text values are HtmlEncoded, and the caller and
                    ' destination cells are added only when a number or a name is present.
                    sMetadata = "<tr>"
                    sMetadata &= StringTable.CachedString82() & System.Web.HttpUtility.HtmlEncode(CallRecord1.StartDateTimeLocal.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)) & StringTable.CachedString84()
                    sMetadata &= StringTable.CachedString85() & CallRecord1.DurationSec.ToString & StringTable.CachedString86()
                    If CallRecord1.Caller.PhoneNumber.Length > 0 OrElse CallRecord1.Caller.Name.Length > 0 Then
                        sMetadata &= StringTable.CachedString87()
                        If CallRecord1.Caller.PhoneNumber.Length > 0 Then sMetadata &= "[" & System.Web.HttpUtility.HtmlEncode(CallRecord1.Caller.PhoneNumber) & StringTable.CachedString89()
                        If CallRecord1.Caller.Name.Length > 0 Then sMetadata &= " (" & System.Web.HttpUtility.HtmlEncode(CallRecord1.Caller.Name) & StringTable.CachedString89()
                        sMetadata &= StringTable.CachedString91()
                    End If
                    If CallRecord1.Destination.PhoneNumber.Length > 0 OrElse CallRecord1.Destination.Name.Length > 0 Then
                        sMetadata &= StringTable.CachedString92()
                        If CallRecord1.Destination.PhoneNumber.Length > 0 Then sMetadata &= "[" & System.Web.HttpUtility.HtmlEncode(CallRecord1.Destination.PhoneNumber) & StringTable.CachedString89()
                        If CallRecord1.Destination.Name.Length > 0 Then sMetadata &= " (" & System.Web.HttpUtility.HtmlEncode(CallRecord1.Destination.Name) & StringTable.CachedString89()
                        sMetadata &= StringTable.CachedString91()
                    End If
                    sMetadata &= StringTable.CachedString93() & System.Web.HttpUtility.HtmlEncode(readySubPath1) & StringTable.CachedString94()
                    sMetadata &= "</tr>"

                    ' Uses the stream overload: it backs up over the closing tail and writes the
                    ' row plus a fresh tail, so the file is a complete HTML document after every
                    ' record.
                    AppendCallRecord(MetadataFile, (vbNewLine & "</table>" & vbNewLine & "</body>" & vbNewLine & "</html>" & vbNewLine).Length, sMetadata & vbNewLine & "</table>" & vbNewLine & "</body>" & vbNewLine & "</html>" & vbNewLine)

                    ' Log fields are written as they are, without any encoding.
                    Dim sLogBuilder As String = StringTable.CachedString96() &
                        CallRecord1.StartDateTimeLocal.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) &
                        StringTable.CachedString97() & CallRecord1.DurationSec.ToString &
                        StringTable.CachedString98() & CallRecord1.Caller.PhoneNumber &
                        StringTable.CachedString99() & CallRecord1.Caller.Name &
                        StringTable.CachedString99() & CallRecord1.Destination.PhoneNumber &
                        StringTable.CachedString99() & CallRecord1.Destination.Name &
                        StringTable.CachedString99() & readySubPath1 &
                        StringTable.CachedString89()

                    System.IO.File.AppendAllText(LogFile, sLogBuilder, System.Text.Encoding.UTF8)


                    ' The queued record is removed only after the audio, the HTML row and the log
                    ' line have all been written.
                    CallRecord1.Delete()

                Catch exx As Exception
                    ' Any failure on a record deletes that record and its XML and ends the pass,
                    ' so such a record is dropped rather than retried.
                    hArchiveLog.LogNormal("ArchiveCallRecords(): " & exx.Message & vbNewLine)
                    CallRecord1.Delete()
                    If System.IO.File.Exists(s) Then System.IO.File.Delete(s)
                    Exit Sub
                End Try

            Next

        Catch ex As Exception
            hArchiveLog.LogNormal("ArchiveCallRecords(): " & ex.Message & vbNewLine)
            ' The rethrow reaches Parallel.Invoke in Run, where it is swallowed.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' GetAvailableArchiveFilename(0) gives the zip still being filled. Every other zip in the
    ''' archive folder has its leftover metadata and log side files stored inside it, and the side
    ''' file is then deleted.
    ''' </summary>
    Private Sub CheckMissingRecordings()
        Try
            If GetArchiveLocalPath.Length = 0 Then Exit Sub
            Dim CurrentArchive As String = GetAvailableArchiveFilename(0)

            Dim ArchiveFileList() As String = Nothing
            ArchiveFileList = GetOldestFilenames(GetArchiveLocalPath, "*" & ARCHIVE_FILE_EXTENSION, 1024)
            If ArchiveFileList Is Nothing OrElse ArchiveFileList.Length = 0 Then Exit Sub

            For Each file In ArchiveFileList
                'Move xml and wal to archive
                If Path.GetFileName(CurrentArchive) <> Path.GetFileName(file) Then
                    Dim MetadataFile As String = Path.GetDirectoryName(file) & "\" & System.IO.Path.GetFileNameWithoutExtension(file) & ARCHIVE_METADATA_FILE_EXTENSION
                    Dim LogFile As String = Path.GetDirectoryName(file) & "\" & System.IO.Path.GetFileNameWithoutExtension(file) & ARCHIVE_LOG_FILE_EXTENSION

                    If IO.File.Exists(MetadataFile) Then
                        Try

                            ' The metadata is stored under the entry name from CachedString102,
                            ' and the log under "Line_End.log" below.
                            AppendCallRecord(file, StringTable.CachedString102(), MetadataFile)
                            System.IO.File.Delete(MetadataFile)
                        Catch ex As Exception
                            ' If the error is not an in-use error, it is swallowed and the side
                            ' file stays, so it is tried again on the next pass. AppendCallRecord
                            ' may already have renamed the zip itself before this handler runs.
                            If ex.Message.Contains(" currently in use by another") Then
                                'PostProcess filename currently in use. Try to rename
                                Try
                                    Dim newFile As String = String.Empty
                                    newFile = Path.GetDirectoryName(file) & "\" & System.IO.Path.GetFileNameWithoutExtension(file) & ARCHIVE_TEMPORARY_METADATA_FILE_EXTENSION
                                    ' Every occurrence of ARCHIVE_TEMPORARY_FILE_EXTENSION in the
                                    ' new path is replaced by a backslash. If the rename fails,
                                    ' the side file is deleted after logging.
                                    newFile = newFile.Replace(ARCHIVE_TEMPORARY_FILE_EXTENSION, "\")


                                    System.IO.File.Move(MetadataFile, newFile)
                                Catch renameEx As Exception
                                    hArchiveLog.LogNormal(StringTable.CachedString106() & ex.Message & vbNewLine)
                                    System.IO.File.Delete(MetadataFile)
                                End Try
                            End If
                        End Try
                    End If

                    If IO.File.Exists(LogFile) Then
                        Try

                            AppendCallRecord(file, "Line_End.log", LogFile)
                            System.IO.File.Delete(LogFile)
                        Catch ex As Exception
                            ' Same handling as for the metadata file, using the temporary log
                            ' extension.
                            If ex.Message.Contains(" currently in use by another") Then
                                'PostProcess filename currently in use. Try to rename
                                Try
                                    Dim newFile As String = String.Empty
                                    newFile = Path.GetDirectoryName(file) & "\" & System.IO.Path.GetFileNameWithoutExtension(file) & ARCHIVE_TEMPORARY_LOG_FILE_EXTENSION
                                    newFile = newFile.Replace(ARCHIVE_TEMPORARY_FILE_EXTENSION, "\")


                                    System.IO.File.Move(LogFile, newFile)
                                Catch renameEx As Exception
                                    hArchiveLog.LogNormal(StringTable.CachedString109() & ex.Message & vbNewLine)
                                    System.IO.File.Delete(LogFile)
                                End Try
                            End If
                        End Try
                    End If

                End If
            Next
        Catch ex As Exception
            hArchiveLog.LogNormal("CheckMissingRecordings(): " & ex.Message & vbNewLine)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds candidate names from the current year and the "Y" year-month pattern. Counter 1 gives
    ''' the base name; a counter n above 1 inserts CachedString114 and then n. The first name
    ''' returned is one that does not exist yet, or the last existing one if it has room for
    ''' readyWavSize below the 204,800-byte cutoff. The loop always ends, because some higher
    ''' counter eventually names a missing file.
    ''' </summary>
    Private Function GetAvailableArchiveFilename(ByVal readyWavSize As Long) As String
        Try
            'Chek path exists
            If Directory.Exists(GetArchiveLocalPath()) = False Then
                IO.Directory.CreateDirectory(GetArchiveLocalPath())
            End If


            'Check if we have an empty file to fill
            Dim fileCounter As Integer = 1
            Dim fileName As String = String.Empty
            Dim nextFileName As String = String.Empty

            While True

                If fileCounter = 1 Then
                    ' Year-month text depends on the current culture and is lowercased before
                    ' FirstLetterCapital runs.
                    fileName = GetArchiveLocalPath() & "\" & DateTime.Now.Year.ToString("0000") & "-" & FirstLetterCapital(DateTime.Now.ToString("Y").ToLower) & ARCHIVE_FILE_EXTENSION
                Else
                    fileName = GetArchiveLocalPath() & "\" & DateTime.Now.Year.ToString("0000") & "-" & FirstLetterCapital(DateTime.Now.ToString("Y").ToLower) & StringTable.CachedString114() & fileCounter.ToString & ARCHIVE_FILE_EXTENSION
                End If
                nextFileName = GetArchiveLocalPath() & "\" & DateTime.Now.Year.ToString("0000") & "-" & FirstLetterCapital(DateTime.Now.ToString("Y").ToLower) & StringTable.CachedString114() & (fileCounter + 1).ToString & ARCHIVE_FILE_EXTENSION
                ' Example with a 100 MB maximum: if the base file holds 50 MB and "…2" is absent,
                ' a 1 MB recording fits and the base file is returned. If the base file is nearly
                ' full, counter 2 names the absent "…2", which is returned as a new archive.
                If (IO.File.Exists(fileName) = False OrElse (IO.File.Exists(nextFileName) = False AndAlso New System.IO.FileInfo(fileName).Length + readyWavSize < GetArchiveMaxSizeBytes() - (20 * 1024 * 10))) Then
                    Exit While
                End If
                fileCounter += 1
            End While



            Return fileName
        Catch ex As Exception
            hArchiveLog.LogNormal("GetAvailableFilename(): " & ex.Message & vbNewLine)
            Throw
        End Try


    End Function

    ''' <summary>
    ''' Checks that both paths are non-empty and exist. It then builds an in-memory zip with one
    ''' entry at readySubPath, holding the whole source file read into memory at level 9.
    ''' QuickAppend adds that entry to targetFile, and the elapsed time is logged with the correct
    ''' singular or plural.
    ''' </summary>
    Private Sub AppendCallRecord(ByVal targetFile As String, ByVal readySubPath As String, ByVal filenameAppend As String)
        Dim dtStart As DateTime = DateTime.UtcNow

        Try
            If targetFile Is Nothing OrElse targetFile.Length = 0 Then Throw New ArgumentNullException("File to be appended is empty")
            If System.IO.File.Exists(targetFile) = False Then Throw New FileNotFoundException("Appended file does not exist", targetFile)
            If filenameAppend Is Nothing OrElse filenameAppend.Length = 0 Then Throw New ArgumentNullException("Append filename is empty")
            If System.IO.File.Exists(filenameAppend) = False Then Throw New FileNotFoundException("Append filename does not exist", filenameAppend)

            Using zFile As New Chilkat.Zip

                If zFile.UnlockComponent(pc) <> True Then
                    Throw New Exception("Invalid zip component serial number")
                End If
                ' "$$$temp.zip" is only the in-memory zip's name; QuickAppend writes into
                ' targetFile.
                If zFile.NewZip("$$$temp.zip") <> True Then Throw New Exception("Failed to initialize append zip " & zFile.LastErrorText)
                Dim zEntry As Chilkat.ZipEntry = zFile.AppendNew(readySubPath)
                zEntry.CompressionLevel = 9
                zEntry.AppendData(System.IO.File.ReadAllBytes(filenameAppend))
                If zFile.QuickAppend(targetFile) <> True Then Throw New Exception("Zip append failed " & zFile.LastErrorText)

            End Using
            Dim ms As Long = CLng((DateTime.UtcNow - dtStart).TotalMilliseconds)
            If (ms = 1) Then
                hArchiveLog.LogNormal("AppendCallRecord - " & System.IO.Path.GetFileName(filenameAppend) & " appended to " & targetFile & " in " & ms.ToString & " millisecond.")
            Else
                hArchiveLog.LogNormal("AppendCallRecord - " & System.IO.Path.GetFileName(filenameAppend) & " appended to " & targetFile & " in " & ms.ToString & " milliseconds.")
            End If

        Catch ex As Exception
            ' On an in-use error, the target zip is renamed with ARCHIVE_MISSED_RENAME_EXTENSION.
            ' Both branches rethrow, so callers always see the failure.
            If ex.Message.Contains(" currently in use by another") Then
                'PostProcess filename currently in use. Try to rename
                Try
                    Dim newFile As String = String.Empty
                    newFile = System.IO.Path.GetDirectoryName(targetFile) & "\" & System.IO.Path.GetFileNameWithoutExtension(targetFile) & ARCHIVE_MISSED_RENAME_EXTENSION
                    newFile = newFile.Replace(ARCHIVE_TEMPORARY_FILE_EXTENSION, "\")


                    System.IO.File.Move(targetFile, newFile)
                Catch exx As Exception
                    hArchiveLog.LogNormal(StringTable.CachedString129() & ex.Message & vbNewLine)

                End Try
                Throw
            Else
                hArchiveLog.LogNormal(StringTable.CachedString130() & ex.Message & vbNewLine)
                Throw
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the last readySubPathSize bytes of targetFile with the UTF-8 bytes of
    ''' xmlDataAppend. The caller passes the closing-tail length, and the new text ends with that
    ''' same tail, so the file only grows. FileShare.Read lets readers open the file during the
    ''' write.
    ''' </summary>
    Private Sub AppendCallRecord(ByVal targetFile As String, ByVal readySubPathSize As Integer, ByVal xmlDataAppend As String)
        Try
            Dim bb() As Byte = System.Text.Encoding.UTF8.GetBytes(xmlDataAppend)

            Using fs As System.IO.FileStream = New IO.FileStream(targetFile, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.Read)
                fs.Position = fs.Length - readySubPathSize
                fs.Write(bb, 0, bb.Length)
                fs.Close()
            End Using
        Catch ex As Exception
            hArchiveLog.LogNormal("CopyFiles(): " & ex.Message & vbNewLine)
            Throw
        End Try
    End Sub



End Class
