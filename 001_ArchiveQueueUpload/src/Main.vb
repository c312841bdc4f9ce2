Imports ArchiveQueueUpload.PelvoLio.Library.Log
Imports System
Imports System.IO
Imports System.Reflection

Public Module Main
    ''' <summary>
    ''' Public, module-wide log handle; it stays Nothing until the LogFile is created below, and the
    ''' outer Catch checks that to choose console or log output.
    ''' </summary>
    Public hLog As LogFile = Nothing

    '// Entry point of our application
    <MTAThread()> _
    Public Sub Main(Arguments() As String)

        Try
            '// Create a log
            Dim sLogpath As String = Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.GetModules()(0).FullyQualifiedName) & "\Log"
            ' The log folder is a "Log" subfolder next to the entry executable's first module; a
            ' failure to create it is only printed and the run goes on.
            If Not Directory.Exists(sLogpath) Then
                Try
                    Directory.CreateDirectory(sLogpath)
                Catch ex As Exception
                    Console.WriteLine("Error, can't create log directory '" & sLogpath & "'. " & ex.Message & ".")
                End Try
            End If

            hLog = New LogFile()
            Try
                ' The LogDebugging setting adds LOG_DEBUG to LOG_NORMAL through a bitwise Or; both
                ' branches write to the console with time and milliseconds.
                If My.Settings.LogDebugging Then
                    hLog.Open(sLogpath, "Archive queue upload", "txt", My.Settings.LogRetentionDays, LogFile.LOGFILE_LEVEL_TYPE.LOG_NORMAL Or LogFile.LOGFILE_LEVEL_TYPE.LOG_DEBUG, LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE Or LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_TIME Or LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_MILLISECONDS)
                Else
                    hLog.Open(sLogpath, "Archive queue upload", "txt", My.Settings.LogRetentionDays, LogFile.LOGFILE_LEVEL_TYPE.LOG_NORMAL, LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE Or LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_TIME Or LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_MILLISECONDS)
                End If
            Catch ex As Exception
                ' An open failure is only printed, so hLog is already a LogFile object rather than
                ' Nothing after this point.
                Console.WriteLine("Main::StartFunction().  Error, unable to open Logfile. " & ex.Message & ".")
            End Try

            Dim sModuleFilename As String = System.Reflection.Assembly.GetEntryAssembly.GetModules()(0).FullyQualifiedName
            ' The "Built" time shown in the banner is the executable file's last write time.
            Dim dtModuleModifiedDate As DateTime = File.GetLastWriteTime(sModuleFilename)

            hLog.LogNormal("PelvoLio Archive upload v" & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Major.ToString & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Minor.ToString & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Build.ToString & "." & System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.Revision.ToString & ". Built " & Format(dtModuleModifiedDate, "d MMM, yyyy h:mm:ss tt") & ".")

            '// Check right # of args
            If Arguments Is Nothing OrElse Arguments.Length <> 2 Then
                ' Exactly two arguments are required; with any other count the usage is printed
                ' and ExitCode is not set here, so it keeps its default of 0.
                Console.WriteLine("Usage : " & sModuleFilename & " <input zip filename> <output path>")
                Exit Sub
            End If

            '// Upload
            TaskArchiveModule.UploadArchive(Arguments(0), Arguments(1))

            '// Log success
            hLog.LogNormal("Archive queued for upload successfully.")

        Catch ex As Exception
            If hLog Is Nothing Then
                Console.WriteLine("Main::Main(). Exception, " & ex.Message & ".")
            Else
                hLog.LogNormal("Main::Main(). Exception, " & ex.Message & ".")
            End If
            ' ExitCode 1 is set only when an exception reaches this handler, so callers can detect
            ' a failed upload.
            Environment.ExitCode = 1
        End Try

    End Sub

End Module
