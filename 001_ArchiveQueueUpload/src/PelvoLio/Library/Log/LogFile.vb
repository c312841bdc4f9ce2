Imports System
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Diagnostics
Imports System.Security.AccessControl

Namespace PelvoLio.Library.Log
Public Class LogFile
    ''' <summary>
    ''' Options for loggers. Options are a bitfield. This means they can be EnabledDisabled individually or in combination.
    ''' </summary>
    <Flags()> Public Enum LOGFILE_OPTION_TYPE

        ''' <summary>
        ''' No logging options required.
        ''' </summary>
        LOG_OPT_NONE = 0

        ''' <summary>
        ''' Logfile must print the process ID.
        ''' </summary>
        LOG_OPT_PID = 1

        ''' <summary>
        ''' Logfile must print the thread ID.
        ''' </summary>
        LOG_OPT_TID = 2

        ''' <summary>
        ''' Logfile output must also be written to the console.
        ''' If ot the logfile is used to log in some parallel processed (for example a windows service) then
        ''' writing to the console of a LocalSystem executed windows service is a performance impact. Not to mention
        ''' you likely don't need to write to the console for that kind of process.
        ''' </summary>
        LOG_OPT_CONSOLE = 4

        ''' <summary>
        ''' Logfile should print the time with each log line.
        ''' </summary>
        LOG_OPT_TIME = 8

        ''' <summary>
        ''' Logfile should print a time as GMT.
        ''' </summary>
        LOG_OPT_GMT = 16

        ''' <summary>
        ''' Logfile should be written to the file.
        ''' </summary>
        LOG_OPT_FILE = 32

        ''' <summary>
        ''' The log line number should be printed
        ''' </summary>
        LOG_OPT_LINENUM = 64

        ''' <summary>
        ''' Logfile should have a windows printf appearance where the text is prefixed with a _a
        ''' </summary>
        LOG_OPT_WINPRINTF = 128

        ''' <summary>
        ''' Logfile should print new line. This option should be ued with a lot of care, because it means that there
        ''' will be no prefix for the rest of the logged line.
        ''' </summary>
        LOG_OPT_NOCRLF = 256

        ''' <summary>
        ''' Log milliseconds too
        ''' </summary>
        LOG_OPT_MILLISECONDS = 512

        ''' <summary>
        ''' Log date too
        ''' </summary>
        LOG_OPT_DATE = 1024

        ''' <summary>
        ''' When set, we don't roll over the logfile on a daily basis. We keep logging according to the number
        ''' of days the oldlogs should be kept (DaysRetention)
        ''' </summary>
        LOG_OPT_SINGLE_ROLLOVER_FILE = 2048

        ''' <summary>
        ''' Don't put the console identifier after the timestamp on a console write. This is handy 
        ''' </summary>
        LOG_OPT_NOCONSOLEEXTENSION = 4096

        ''' <summary>
        ''' Use the name as a prefix, so name_date.ext instead of date name.ext
        ''' </summary>
        LOG_OPT_USE_NAME_AS_PREFIX = 8192

    End Enum

    ''' <summary>
    ''' Logging levels. The loglevels are also flags. This means they can be combined to enable more loglevels at once.
    ''' </summary>
    <Flags()> _
    Public Enum LOGFILE_LEVEL_TYPE

        ''' <summary>
        ''' Normal loglevels, should indicate changes of state only
        ''' </summary>
        LOG_NORMAL = 1

        ''' <summary>
        ''' Log the callstack when a function is called, generally what a debugger on a function can list.
        ''' </summary>
        LOG_FUNCTION = 2

        ''' <summary>
        ''' Full onscreen debugging
        ''' </summary>
        LOG_DEBUG = 4

    End Enum

    Private mMutex As Mutex = Nothing
    Private mLogFile As FileStream = Nothing    ' // The active logfile
    Private mLogStream As StreamWriter = Nothing    ' // Streamwriter for the logfile
    Private mLogHeader As String = String.Empty   ' // The log header
    Private mLogPath As String = String.Empty
    Private mFileExtension As String = String.Empty
    Private mConsoleIdentifier As String = String.Empty
    Private mPostFilename As String = String.Empty    ' // THe filename, without extension
    Private mLastLogDate As DateTime = Now  ' // For day change
    Private mOptions As LOGFILE_OPTION_TYPE = LOGFILE_OPTION_TYPE.LOG_OPT_NONE   ' // Misc options
    Private mDaysRetention As Integer = 0
    Private mLoggingLevels As LOGFILE_LEVEL_TYPE = LOGFILE_LEVEL_TYPE.LOG_NORMAL   ' // Which logging levels are to be logged

    ''' <summary>
    ''' Close the logfile and reset all variables
    ''' </summary>
    Public Sub Close()
        Try
            ' // Flush and close the logstream
            If Not mLogStream Is Nothing Then
                mLogStream.Close()
                mLogStream = Nothing
            End If

            ' // Close the logfile
            If Not mLogFile Is Nothing Then
                mLogFile.Close()
                mLogFile = Nothing
            End If

            ' // If the mutex has been created, close it
            If Not mMutex Is Nothing Then
                mMutex.Close()
                mMutex = Nothing
            End If

            ' // And reset any var
            mLogPath = String.Empty
            mLogHeader = String.Empty
            mFileExtension = String.Empty
            mConsoleIdentifier = String.Empty
            mPostFilename = String.Empty
            mLastLogDate = Now
            mOptions = LOGFILE_OPTION_TYPE.LOG_OPT_NONE
            mDaysRetention = 0
            mLoggingLevels = LOGFILE_LEVEL_TYPE.LOG_NORMAL

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' <p>
    ''' Open a logfile
    ''' If the logfile can't be opened, a false is returned
    ''' </p>
    ''' </summary>
    ''' <param name="Path">Path to the logfiles</param>
    ''' <param name="PostFilename">Postfilename for the logfile, can be emptystring to omit postfilename</param>
    ''' <param name="FileExtension">File extension, no '.' needed. This might contain a mutex stream, if so, it's ignored.</param>
    ''' <param name="LoggingLevels">LOGFILE_LEVEL_XXX enumeration, indicates at which logging levels the log should be expected to log info</param>
    ''' <param name="Options">LOG_OPT_XXX enumeration. This enumeration is a bitfield to obtain the options to use in a log</param>
    ''' <param name="Header">Log header, will be written verbatim to the logfile. If empty or null (nothing) no header is written</param>
    ''' <param name="ConsoleIdentifier">To be print in function of el_consolelog option. Can be omitted</param>
    Public Function Open(ByVal Path As String, ByVal PostFilename As String, ByVal FileExtension As String, Optional ByVal DaysRetention As Integer = 7, Optional ByVal LoggingLevels As LOGFILE_LEVEL_TYPE = LOGFILE_LEVEL_TYPE.LOG_NORMAL, Optional ByVal Options As LOGFILE_OPTION_TYPE = LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE Or LOGFILE_OPTION_TYPE.LOG_OPT_FILE Or LOGFILE_OPTION_TYPE.LOG_OPT_TIME, Optional ByVal Header As String = Nothing, Optional ByVal ConsoleIdentifier As String = Nothing) As Boolean
        Dim MutexName As String = String.Empty

        Try
            Me.Close()

            If Path Is Nothing Or FileExtension Is Nothing Then
                Throw New ArgumentNullException()
            End If

            ' // path can't be empty
            If Path.Length = 0 Or FileExtension.Length = 0 Then
                Return False
            End If

            ' // Make sure path ends with a directory separator
            If Not Path.EndsWith("\") Then
                Path &= "\"
            End If

            ' // Store a few vars
            mLogPath = Path
            mFileExtension = FileExtension
            mLogHeader = Header
            If PostFilename Is Nothing Then
                mPostFilename = String.Empty
            Else
                mPostFilename = PostFilename
            End If
            If ConsoleIdentifier Is Nothing Then
                mConsoleIdentifier = String.Empty
            Else
                mConsoleIdentifier = ConsoleIdentifier
            End If
            mLastLogDate = Date.Now.Date
            mDaysRetention = DaysRetention
            mLoggingLevels = LoggingLevels
            mOptions = Options

            ' // Construct a mutexname
            MutexName = mLogPath & mPostFilename & mFileExtension
            MutexName = MutexName.Replace("\", Nothing)
            MutexName = MutexName.Replace(";", Nothing)
            MutexName = MutexName.Replace(".", Nothing)
            MutexName = MutexName.Replace(" ", Nothing)
            MutexName = MutexName.Trim()

            ' // Try to open an existing mutex
            Try
                mMutex = Mutex.OpenExisting(MutexName)
            Catch ex As WaitHandleCannotBeOpenedException
                ' Ignore, all we need to know is it doesn't exist yet
            Catch exIO As UnauthorizedAccessException
                Console.WriteLine("Unauthorized access: {0}", exIO.Message)
                Me.Close()
                Return False
            Catch exUnknown As Exception
                Console.WriteLine("Error opening mutex: {0}", exUnknown.Message)
                Me.Close()
                Return False
            End Try

            ' // The mutex may not be created, attempt to create it
            Try
                Dim createdNew As Boolean = False
                Dim mSec As New MutexSecurity()
                Dim usersAR As New MutexAccessRule("Everyone", MutexRights.FullControl, AccessControlType.Allow)

                ' // Add the ACE to the ACL, then create the new Mutex.
                mSec.AddAccessRule(usersAR)
                If Not mMutex Is Nothing Then mMutex.Close()
                mMutex = New Mutex(False, MutexName, createdNew, mSec)

                ' // Check for an error
                If mMutex Is Nothing Then
                    Me.Close()
                    Return False
                End If
            Catch e As Exception
                Me.Close()
                Return False
            End Try

            Return True
        Catch ex As Exception
            Me.Close()
            Return False
        End Try
    End Function


    ''' <summary>
    ''' <p>
    ''' Write a LOGFILE_LEVEL_NORMAL logline
    ''' </p>
    ''' </summary>
    ''' <param name="Message">Message to be logged at normal level</param>
    ''' <remarks></remarks>
    Public Sub LogNormal(ByVal Message As String)
        Try
            ' // Message can't be nothing at all
            If Message = Nothing Then
                Throw New ArgumentNullException()
            End If

            ' // Only log if we declared normal logging level
            If (mLoggingLevels And LOGFILE_LEVEL_TYPE.LOG_NORMAL) <> LOGFILE_LEVEL_TYPE.LOG_NORMAL Then
                Exit Sub
            End If

            ' // Write the string
            WriteLogLine(Message)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' <p>
    ''' Log an exception with a given message
    ''' </p>
    ''' </summary>
    ''' <param name="Message">Log Text</param>
    ''' <param name="Exception">Current Exception</param>
    ''' <remarks></remarks>
    Public Sub LogException(ByVal Message As String, ByVal Exception As Exception, Optional ByVal LogtoEventLog As Boolean = False)
        Dim LogText As String = String.Empty

        Try
            ' // Message can't be nothing at all
            If Message = Nothing Then
                Throw New ArgumentNullException()
            End If

            LogText = Message & vbNewLine & " Error : " & Exception.Message & vbNewLine
            LogText &= " Error : " & Mid(Exception.StackTrace, Math.Max(1, InStr(Exception.StackTrace, " in ", CompareMethod.Text)), 300)

            ' // Only log if we declared normal logging level
            If (mLoggingLevels And LOGFILE_LEVEL_TYPE.LOG_NORMAL) = LOGFILE_LEVEL_TYPE.LOG_NORMAL Then
                WriteLogLine(LogText)
            End If

            ' // Log to the eventlog
            If LogtoEventLog Then
                LogEvent(LogText, EventLogEntryType.Error)
            End If

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' <p>
    ''' Log a string into the windows event log
    ''' </p>
    ''' </summary>
    ''' <param name="Logtext">Text to be logged into the eventlog</param>
    ''' <param name="AppSource">Current process name</param>
    ''' <param name="LogType">Information, Error or warning</param>
    ''' <param name="EventID">Eventid number</param>
    ''' <remarks></remarks>
    Public Function LogEvent(ByVal Logtext As String, Optional ByVal LogType As EventLogEntryType = EventLogEntryType.Information, Optional ByVal AppSource As String = "", Optional ByVal EventID As Integer = 0, Optional ByVal Category As Int16 = 0) As Boolean
        Try
            If AppSource.Length = 0 Then
                AppSource = Process.GetCurrentProcess().ProcessName
            End If

            EventLog.WriteEntry(AppSource, Logtext, LogType, EventID, Category)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' <p>
    ''' Write a LOGFILE_LEVEL_DEBUG logline
    ''' </p>
    ''' </summary>
    ''' <param name="Message">Message to be logged</param>
    ''' <remarks></remarks>
    Public Sub LogDebug(ByVal Message As String)
        Try
            ' // Message can't be nothing at all
            If Message = Nothing Then
                Throw New ArgumentNullException()
            End If

            ' // Only log if we declared debug logging level
            If (mLoggingLevels And LOGFILE_LEVEL_TYPE.LOG_DEBUG) <> LOGFILE_LEVEL_TYPE.LOG_DEBUG Then
                Exit Sub
            End If

            ' // Write the string
            WriteLogLine(Message)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' <p>
    ''' Logging at function level. Only do this for important functions, like functions who can be
    ''' called by multiple callers and return a value. Never try to log a function which returns a value
    ''' row wise. Text will be prefixed with - if this relates to a function.
    ''' </p>
    ''' </summary>
    ''' <param name="Message">Message to be logged</param>
    ''' <remarks></remarks>
    Public Sub LogFunction(ByVal Message As String)
        Try
            ' // Message can't be nothing at all
            If Message = Nothing Then
                Throw New ArgumentNullException()
            End If

            ' // Only log if we declared debug logging level
            If (mLoggingLevels And LOGFILE_LEVEL_TYPE.LOG_FUNCTION) <> LOGFILE_LEVEL_TYPE.LOG_FUNCTION Then
                Exit Sub
            End If

            ' // Write the string
            WriteLogLine(Message)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' <p>
    ''' Write a string to the logfile. 
    ''' </p>
    ''' </summary>
    ''' <param name="Message">String to be written to the logfile</param>
    ''' <remarks></remarks>
    Private Function WriteLogLine(ByVal Message As String) As Boolean
        Dim dtToday As DateTime = Now()
        Dim sPrefix As String = String.Empty
        Dim sEndOfLine As String = String.Empty

        ' // Get at the mutex first
        Dim bAcquired As Boolean
        Try
            bAcquired = mMutex.WaitOne(1000, False)
        Catch ex As AbandonedMutexException
            ' // The mutex is now owned by this thread and is released in the Finally below
            bAcquired = True
        End Try
        If Not bAcquired Then
            Return False
        End If

        Try
            ' // Check to generate times in GMT
            If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_GMT) = LOGFILE_OPTION_TYPE.LOG_OPT_GMT Then
                dtToday = dtToday.ToUniversalTime()
            End If

            ' // If the logfile is not yet created, the logfile stream is empty, or it's this is indeed a new date
            If (mLogFile Is Nothing Or Not mLastLogDate.ToShortDateString.Equals(dtToday.ToShortDateString)) Then
                If Not OpenTodaysLogfile(dtToday) Then
                    Return False
                End If

                ' // New file, time to check for oldfiles for deleting
                PurgeOldLogFiles()

                mLastLogDate = dtToday
            End If

            ' // If we want a date prefix
            If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_DATE) = LOGFILE_OPTION_TYPE.LOG_OPT_DATE Then
                sPrefix = Format(dtToday, "dd/MM/yyyy") & " "
            End If

            ' // If we want to write the time on the log line
            If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_TIME) = LOGFILE_OPTION_TYPE.LOG_OPT_TIME Then

                If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_MILLISECONDS) = LOGFILE_OPTION_TYPE.LOG_OPT_MILLISECONDS Then
                    sPrefix &= Format(dtToday, "HH:mm:ss:fff") & " "
                Else
                    sPrefix &= Format(dtToday, "HH:mm:ss") & " "
                End If

            End If

            ' // If we want to print the pid
            If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_PID) = LOGFILE_OPTION_TYPE.LOG_OPT_PID Then
                sPrefix &= Process.GetCurrentProcess.Id.ToString.PadLeft(6) & " "
            End If

            ' // If we want to print the tid
            If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_TID) = LOGFILE_OPTION_TYPE.LOG_OPT_TID Then
                sPrefix &= Thread.CurrentThread.ManagedThreadId.ToString.PadLeft(6) & " "
            End If

            ' // If we want to print a CR/LF
            If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_NOCRLF) <> LOGFILE_OPTION_TYPE.LOG_OPT_NOCRLF Then
                sEndOfLine = vbCrLf
            End If

            ' // Lock all writes to the log
            SyncLock mLogStream
                ' // If we need to print to the console, do it now
                If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE) = LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE Then
                    If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_NOCONSOLEEXTENSION) = LOGFILE_OPTION_TYPE.LOG_OPT_NOCONSOLEEXTENSION Then
                        Console.Write(sPrefix & Message & sEndOfLine)
                    ElseIf mConsoleIdentifier.Length = 0 Then
                        Console.Write(sPrefix & " " & Message & sEndOfLine)
                    Else
                        Console.Write(sPrefix & mConsoleIdentifier.PadRight(3) & " " & Message & sEndOfLine)
                    End If
                End If

                ' // Append at the end of the file
                Try
                    mLogStream.BaseStream.Seek(0, SeekOrigin.End)
                    mLogStream.Write(sPrefix & Message & sEndOfLine)
                Catch ex As Exception
                End Try
            End SyncLock


            Return True
        Catch ex As Exception
            Return False
        Finally
            mMutex.ReleaseMutex()
        End Try
    End Function

    ''' <summary>
    ''' <p>
    ''' Scan the path of current logfiles for complete old files
    ''' </p>
    ''' </summary>
    Private Sub PurgeOldLogFiles()
        Dim purgeDay As DateTime = Now()
        Dim fileFilter As String = String.Empty

        Try

            ' // If retention is zero, no reason to go ahead
            If mDaysRetention = 0 Then
                Exit Sub
            End If

            ' // Path must exist to check
            If Not Directory.Exists(mLogPath) Then
                Exit Sub
            End If

            ' // Calculate the purgeday
            purgeDay = DateAndTime.Now.Date.AddDays(-mDaysRetention)

            ' // Depending on what we must give as androom name prefix or postfix
            If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_USE_NAME_AS_PREFIX) = 0 Then
                fileFilter = "*" & mPostFilename & "." & mFileExtension
            Else
                fileFilter = mFileExtension & "_*.log"
            End If

            Dim scanIdx As Integer          ' // For scanning the filename
            Dim digits As Char() = "0123456789".ToCharArray()
            Dim dateDigitsBuilder As New StringBuilder
            Dim dateDigits As String = String.Empty
            Dim oldYear As Integer = 0          ' // Year the filename refers to
            Dim oldMonth As Integer = 0         ' // Month the filename refers to
            Dim oldDay As Integer = 0           ' // Day the filename refers to
            Dim parsedFileDate As New DateTime
            Dim stillReading As Boolean = False   ' // While reading the name
            Dim idxCheck As Integer = 0         ' // Index for check
            Dim successRead As Boolean = False    ' // Returned from check

            Dim scanTime As DateTime = DateAndTime.Now

            ' // Scan all files that match our filter
            For Each activeFile As String In Directory.GetFiles(mLogPath, fileFilter)
                Try
                    ' // Set the scanner loose
                    scanIdx = 0
                    stillReading = True
                    successRead = False

                    While stillReading

                        ' // Drop out the reading buffer
                        dateDigitsBuilder.Length = 0

                        ' // Find the first numeral
                        scanIdx = activeFile.IndexOfAny(digits, scanIdx)

                        ' // Anything found ?
                        If scanIdx < 0 Then
                            successRead = False
                            stillReading = False

                            ' // Drop out of loop
                            Exit While
                        End If

                        ' // Assume a succesful read until proven otherwise
                        successRead = True

                        ' // Read the year
                        For idxCheck = scanIdx To scanIdx + 3
                            If Char.IsDigit(activeFile.Chars(idxCheck)) Then
                                dateDigitsBuilder.Append(activeFile.Chars(idxCheck))
                            Else
                                successRead = False
                                Exit For
                            End If
                        Next

                        ' // Read the month
                        If successRead Then
                            For idxCheck = scanIdx + 5 To scanIdx + 6
                                If Char.IsDigit(activeFile.Chars(idxCheck)) Then
                                    dateDigitsBuilder.Append(activeFile.Chars(idxCheck))
                                Else
                                    successRead = False
                                    Exit For
                                End If
                            Next
                        End If

                        ' // and the day
                        If successRead Then
                            For idxCheck = scanIdx + 8 To scanIdx + 9
                                If Char.IsDigit(activeFile.Chars(idxCheck)) Then
                                    dateDigitsBuilder.Append(activeFile.Chars(idxCheck))
                                Else
                                    successRead = False
                                    Exit For
                                End If
                            Next
                        End If

                        ' // If one of the characters read was not a digit
                        ' // get the next index to check
                        If successRead Then
                            stillReading = False
                        Else
                            scanIdx += 1
                        End If
                    End While

                    ' // Do we have a date ?
                    If successRead Then
                        ' // Get the datepart
                        dateDigits = dateDigitsBuilder.ToString()

                        ' // Translate
                        oldYear = dateDigits.Substring(0, 4)
                        oldMonth = dateDigits.Substring(4, 2)
                        oldDay = dateDigits.Substring(6, 2)

                        ' // See if we need to purge
                        parsedFileDate = New Date(oldYear, oldMonth, oldDay)
                        If Date.Compare(parsedFileDate, purgeDay) < 0 Then
                            ' // Go remove this file
                            File.Delete(activeFile)
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' <p>
    ''' Open a logfile for appending
    ''' </p>
    ''' </summary>
    ''' <returns>True on success, False on error.</returns>
    ''' <remarks></remarks>
    Private Function OpenTodaysLogfile(ByVal Today As DateTime) As Boolean
        Dim WriteHeader As Boolean = False
        Dim sFilename = String.Empty

        ' // Close an open log file if we can
        If Not mLogStream Is Nothing Then
            mLogStream.Close()
            mLogStream = Nothing
        End If

        If Not mLogFile Is Nothing Then
            mLogFile.Close()
            mLogFile = Nothing
        End If

        '  // If we want timestamp prefix on the filename
        If (mOptions And LOGFILE_OPTION_TYPE.LOG_OPT_USE_NAME_AS_PREFIX) = LOGFILE_OPTION_TYPE.LOG_OPT_USE_NAME_AS_PREFIX Then
            sFilename = mLogPath & "\" & mFileExtension & "_" & Format(Today, "yyyy-MM-dd") & ".log"
        Else
            ' // No, just an ordinary filename
            If mPostFilename.Length = 0 Then
                sFilename = mLogPath & "\" & Format(Today, "yyyy-MM-dd") & "." & mFileExtension
            Else
                sFilename = mLogPath & "\" & Format(Today, "yyyy-MM-dd") & " " & mPostFilename & "." & mFileExtension
            End If
        End If

        ' // If the file doesn't exist yet, we must write a header
        If Not File.Exists(sFilename) Then
            WriteHeader = True
        End If

        ' // Now create (or open) the logfile for writing
        Try
            mLogFile = New FileStream(sFilename, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
            mLogStream = New StreamWriter(mLogFile)
            mLogStream.AutoFlush = True
        Catch ex As IOException
            ' // There was an error
            Return False
        Catch ex As Exception
            ' // There was an error
            Return False
        End Try

        ' // Write the log header (if any)
        If WriteHeader Then
            ' // Write the header
            If Not mLogHeader Is Nothing Then
                mLogStream.WriteLine(mLogHeader)
                mLogStream.Flush()
            End If
        End If

        Return True
    End Function

End Class
End Namespace
