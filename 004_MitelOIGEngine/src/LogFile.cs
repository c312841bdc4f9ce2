using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Diagnostics;
using System.Text;
using System.Security.Principal;
using System.Security.AccessControl;

namespace MitelOIGEngine
{
    /// <summary>
    /// Writes dated log files that several processes can share; a named mutex built from the path,
    /// post-filename and extension serialises writers. Public methods swallow exceptions, so a
    /// failure shows only as a false return or a lost line.
    /// </summary>
    public class LogFile
    {
        // Logging levels
        [Flags()]
        public enum LOGFILE_LEVEL_TYPE
        {
            /// <summary>
            /// Levels are bit flags and may be combined; each Log method checks only its own bit,
            /// so LOG_NORMAL | LOG_DEBUG (0x05) lets both through.
            /// </summary>
            LOG_NORMAL = 0x01,
            LOG_FUNCTION = 0x02,
            LOG_DEBUG = 0x04
        }

        // Options for the type of output. Set in the Open() method.
        [Flags()]
        public enum LOGFILE_OPTION_TYPE
        {
            /// <summary>
            /// Options combine as bits; the default in Open is CONSOLE | TIME | FILE = 0x2C.
            /// </summary>
            LOG_OPT_NONE = 0x00,
            LOG_OPT_PID = 0x01,
            LOG_OPT_TID = 0x02,
            LOG_OPT_CONSOLE = 0x04,
            LOG_OPT_TIME = 0x08,
            LOG_OPT_GMT = 0x10,
            LOG_OPT_FILE = 0x20,
            LOG_OPT_LINENUM = 0x40,
            LOG_OPT_WINPRINTF = 0x80,
            LOG_OPT_NOCRLF = 0x100,
            LOG_OPT_MILLISECONDS = 0x200,
            LOG_OPT_DATE = 0x400,
            LOG_OPT_SINGLE_ROLLOVER_FILE = 0x800,
            LOG_OPT_NOCONSOLEEXTENSION = 0x1000,
            LOG_OPT_USE_NAME_AS_PREFIX = 0x2000
        }

        private System.Threading.Mutex mMutex;
        private FileStream mLogFile;
        private StreamWriter mLogStream;
        private LOGFILE_OPTION_TYPE mOptions;
        private int mDaysRetention;

        private string mLogHeader = string.Empty;       // The optional header for the output file
        private string mLogPath = string.Empty;         // The directory of the file
        private string mFileExtension = string.Empty;   // Extension
        private string mConsoleIdentifier = string.Empty;
        private string mPostFilename = string.Empty;    // Extra data added to the end of the filename
        /// <summary>
        /// Compared by short date string in WriteLogLine; a differing day forces today's file to be
        /// opened.
        /// </summary>
        private System.DateTime mLastLogDate = System.DateTime.Now;

        private LOGFILE_LEVEL_TYPE mLoggingLevels = LOGFILE_LEVEL_TYPE.LOG_NORMAL;


        /// <summary>  Closes and invalidates all resources. </summary>
        /// <remarks>  You need to call Open() to write to the file once Close() is called.
        /// Close is called by Open.
        /// This class does not throw so that no error checking HAS to be done. </remarks>
        public void Close()
        {
            try
            {
                // Clean up the logging stream
                if (mLogStream != null)
                {
                    mLogStream.Close();
                    mLogStream = null;
                }

                if (mLogFile != null)
                {
                    mLogFile.Close();
                    mLogFile = null;
                }

                if (mMutex != null)
                {
                    mMutex.Close();
                    mMutex = null;
                }

                mLogPath = string.Empty;
                mLogHeader = string.Empty;
                mFileExtension = string.Empty;
                mConsoleIdentifier = string.Empty;
                mPostFilename = string.Empty;
                // Leaves mLogFile null, so the next write, after a reopen, opens a fresh file.
                mLastLogDate = DateTime.Now;
                mOptions = LOGFILE_OPTION_TYPE.LOG_OPT_NONE;
                mDaysRetention = 0;
                mLoggingLevels = LOGFILE_LEVEL_TYPE.LOG_NORMAL;
            }
            catch (Exception)
            {

            }
        }

        /// <summary>  Opens the logfile handle </summary>
        /// <param name="Path"> File system path</param>
        /// <param name="PostFilename"> Extra text added to the end of the filename </param>
        /// <param name="FileExtension"> File extension </param>
        /// <param name="DaysRetention"> Number of days to keep old log files. 0 keeps them all. </param>
        /// <param name="LoggingLevels"> Logging levels to output </param>
        /// <param name="Options"> Output options </param>
        /// <param name="Header"> Header to be displayed at head of file.  Set to null if no header is required </param>
        /// <param name="ConsoleIdentifier"> String to be displayed after the date to identify console output </param>
        public bool Open(string Path, string PostFilename, string FileExtension,
            int DaysRetention = 7,
            LOGFILE_LEVEL_TYPE LoggingLevels = LOGFILE_LEVEL_TYPE.LOG_NORMAL,
            LOGFILE_OPTION_TYPE Options = LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE | LOGFILE_OPTION_TYPE.LOG_OPT_TIME | LOGFILE_OPTION_TYPE.LOG_OPT_FILE,
            string Header = null,
            string ConsoleIdentifier = null
            )
        {
            string sMutex = string.Empty;

            // Open does NOT throw
            try
            {
                // Call close to invalidate any outstanding handles and resources
                Close();

                // Non-short-circuit OR: both operands are evaluated, which is harmless here since
                // each is only a null test.
                if (Path == null | FileExtension == null)
                {
                    // Caught by the outer handler below, so a null argument ends as a false
                    // return, never an exception.
                    throw new ArgumentNullException();
                }
                if (Path.Length == 0 || FileExtension.Length == 0)
                {
                    return false;
                }

                // Append Path so that that it ends with trailing '\'  //
                if (!Path.EndsWith("\\"))
                {
                    // The filename builders also insert a backslash, so paths end up with a
                    // doubled separator, which Windows accepts.
                    Path = Path + "\\";
                }
                mLogPath = Path;

                mFileExtension = FileExtension;
                mLogHeader = Header;

                mDaysRetention = DaysRetention;

                if (PostFilename == null)
                {
                    mPostFilename = string.Empty;
                }
                else
                {
                    mPostFilename = PostFilename;
                }

                if (ConsoleIdentifier == null)
                {
                    mConsoleIdentifier = string.Empty;
                }
                else
                {
                    mConsoleIdentifier = ConsoleIdentifier;
                }

                // Only the date part is kept, so the first write compares calendar days.
                mLastLogDate = DateTime.Now.Date;

                // Options and Logging levels are used in OpenTodaysLogfile  //
                mLoggingLevels = LoggingLevels;
                mOptions = Options;

                // Grap a reference to the Mutex created by another instance (if it exists).  //
                sMutex = mLogPath + mPostFilename + mFileExtension;

                // Backslashes would make the mutex name a namespace path, so they are removed;
                // e.g. "C:\Logs\" + "Svc" + "txt" becomes "C:LogsSvctxt".
                sMutex = sMutex.Replace("\\", null);
                sMutex = sMutex.Replace(";", null);
                sMutex = sMutex.Replace(".", null);
                sMutex = sMutex.Replace(" ", null);
                sMutex = sMutex.Trim();

                NTAccount everyone;
                MutexAccessRule rule;
                bool IsNewMutex;
                MutexSecurity mutexSecurity;

                try
                {
                    // The handle from this lookup is closed and replaced by the constructor call below;
                    // here it only turns an access-denied mutex into an early false return.
                    mMutex = System.Threading.Mutex.OpenExisting(sMutex);
                }
                catch (WaitHandleCannotBeOpenedException)
                {
                    // Thrown when an existing Mutex cannot be found
                }
                catch (UnauthorizedAccessException ex)
                {
                    Console.WriteLine("Unauthorized access: {0}", ex.Message);
                    Close();
                    return false;
                }
                catch (Exception ex)
                {
                    Console.WriteLine("Error opening mutex: {0}", ex.Message);
                    Close();
                    return false;
                }

                // Create a Mutex User Security Identifier and create a Rule Chain on the Mutex //
                everyone = new NTAccount(new SecurityIdentifier(WellKnownSidType.WorldSid, null).Translate(typeof(NTAccount)).ToString());

                // Create a named Mutex that can be used from other sessions and is available to all users // 
                try
                {
                    IsNewMutex = false;

                    // With ACLs  //
                    mutexSecurity = new MutexSecurity();
                    rule = new MutexAccessRule(everyone.Value, MutexRights.FullControl, AccessControlType.Allow);
                    mutexSecurity.AddAccessRule(rule);

                    // With ACLs - This will CREATE a named global mutex and return it if it doesn't already exist //
                    if (mMutex != null) mMutex.Close();
                    mMutex = new System.Threading.Mutex(false, sMutex, out IsNewMutex, mutexSecurity);

                    if (mMutex == null)
                    {
                        Close();
                        return false;
                    }
                }
                catch (Exception)
                {
                    Close();
                    return false;
                }

                // No file is opened yet; the first WriteLogLine opens today's file.
                return true;
            }
            catch (Exception)
            {
                Close();
                return false;
            }

        }

        /// <summary>
        /// Message is displayed if LOG_NORMAL
        /// </summary>
        /// <param name="Message"></param>
        public void LogNormal(string Message)
        {
            try
            {
                if (Message == null)
                {
                    throw new ArgumentNullException();
                }
                if ((mLoggingLevels & LOGFILE_LEVEL_TYPE.LOG_NORMAL) != LOGFILE_LEVEL_TYPE.LOG_NORMAL)
                {
                    return; // Not defined to log
                }
                WriteLogLine(Message);
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Must use this to format message with Exception Error messages
        /// </summary>
        /// <param name="Message"></param>
        /// <param name="Exception"></param>
        /// <param name="LogtoEventLog"></param>
        public void LogException(string Message, Exception Exception, bool LogtoEventLog = false)
        {
            string ExceptionMsg = string.Empty;
            try
            {
                if (Message == null)
                {
                    throw new ArgumentNullException();
                }
                ExceptionMsg = Message + Environment.NewLine + " Error : " + Exception.Message + Environment.NewLine;
                string stackTrace = Exception.StackTrace ?? string.Empty;
                // Starts the trace at the first " in " (the source location); with none found
                // IndexOf gives -1, clamped to 0.
                int inIndex = Math.Max(stackTrace.IndexOf(" in "), 0);
                // Caps the trace at 300 characters; the length minus the start is never
                // negative, so Substring stays in range.
                ExceptionMsg = ExceptionMsg + " Error : " + stackTrace.Substring(inIndex, Math.Min(300, stackTrace.Length - inIndex));

                // LogException writes to the file only under LOG_NORMAL; the event log gets the
                // text whatever the level.
                if ((mLoggingLevels & LOGFILE_LEVEL_TYPE.LOG_NORMAL) == LOGFILE_LEVEL_TYPE.LOG_NORMAL)
                {
                    WriteLogLine(ExceptionMsg);
                }

                if (LogtoEventLog)
                {
                    LogEvent(ExceptionMsg, System.Diagnostics.EventLogEntryType.Error, "", 0, 0);
                }
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// This will log to the Windows Event Log
        /// </summary>
        /// <param name="Logtext"></param>
        /// <param name="LogType"></param>
        /// <param name="AppSource"></param>
        /// <param name="EventID"></param>
        /// <param name="Category"></param>
        public bool LogEvent(string Logtext,
                             System.Diagnostics.EventLogEntryType LogType = System.Diagnostics.EventLogEntryType.Information,
                             string AppSource = "",
                             int EventID = 0,
                             short Category = 0)
        {
            try
            {
                // An empty source falls back to the process name; writing under a source that is
                // not yet registered can need admin rights, and any failure returns false.
                if (AppSource.Length == 0)
                {
                    AppSource = System.Diagnostics.Process.GetCurrentProcess().ProcessName;
                }
                EventLog.WriteEntry(AppSource, Logtext, LogType, EventID, Category);

                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Convenience method to log only if flag is set
        /// </summary>
        /// <param name="Message"></param>
        public void LogDebug(string Message)
        {
            try
            {
                if (Message == null)
                {
                    throw new ArgumentNullException();
                }
                if ((mLoggingLevels & LOGFILE_LEVEL_TYPE.LOG_DEBUG) != LOGFILE_LEVEL_TYPE.LOG_DEBUG)
                {
                    return; // Not defined to log
                }
                WriteLogLine(Message);
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// Convenience method to log only if flag is set
        /// </summary>
        /// <param name="Message"></param>
        public void LogFunction(string Message)
        {
            try
            {
                if (Message == null)
                {
                    throw new ArgumentNullException();
                }
                if ((mLoggingLevels & LOGFILE_LEVEL_TYPE.LOG_FUNCTION) != LOGFILE_LEVEL_TYPE.LOG_FUNCTION)
                {
                    return; // Not defined to log
                }
                WriteLogLine(Message);
            }
            catch (Exception)
            {

            }
        }



        /// <param name="Message"></param>
        private bool WriteLogLine(string Message)
        {
            DateTime dtLocal = DateTime.Now;
            string MessageExtras = string.Empty;
            string CRLF = string.Empty;

            // Obtain exclusive access to the mutex (Wait For 1s)  //
            bool acquired;
            try
            {
                acquired = mMutex.WaitOne(1000, false);
            }
            catch (AbandonedMutexException)
            {
                // The mutex is now owned by this thread and is released in the finally below.
                acquired = true;
            }
            if (acquired == false)
            {
                return false;
            }

            try
            {

                if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_GMT) == LOGFILE_OPTION_TYPE.LOG_OPT_GMT)
                {
                    // With GMT the stamps, the day rollover and the file name date all use UTC.
                    dtLocal = dtLocal.ToUniversalTime();
                }

                // Reopens when no file is open or the day changed; old files are purged only at
                // this point, once per day per instance.
                if ((mLogFile == null | !mLastLogDate.ToShortDateString().Equals(dtLocal.ToShortDateString())))
                {
                    // If the filestream has been invalidated in any way or if this is the first logon of the day 
                    if (OpenTodaysLogfile(dtLocal) == false)
                    {
                        return false;
                    }
                    this.PurgeOldLogFiles();
                    this.mLastLogDate = dtLocal;
                }

                // Built Prepend Message - MessageExtras // 
                if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_DATE) == LOGFILE_OPTION_TYPE.LOG_OPT_DATE)
                {
                    // Date uses the current culture's separator here, while times use the
                    // invariant culture.
                    MessageExtras = dtLocal.ToString("dd/MM/yyyy") + " ";
                }

                if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_TIME) == LOGFILE_OPTION_TYPE.LOG_OPT_TIME)
                {
                    if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_MILLISECONDS) == LOGFILE_OPTION_TYPE.LOG_OPT_MILLISECONDS)
                    {
                        MessageExtras = MessageExtras + dtLocal.ToString("HH:mm:ss:fff", System.Globalization.CultureInfo.InvariantCulture) + " ";
                    }
                    else
                    {
                        MessageExtras = MessageExtras + dtLocal.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + " ";
                    }
                }

                if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_PID) == LOGFILE_OPTION_TYPE.LOG_OPT_PID)
                {
                    MessageExtras = MessageExtras + Process.GetCurrentProcess().Id.ToString().PadLeft(6) + " ";
                }

                if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_TID) == LOGFILE_OPTION_TYPE.LOG_OPT_TID)
                {
                    MessageExtras = MessageExtras + Thread.CurrentThread.ManagedThreadId.ToString().PadLeft(6) + " ";
                }

                if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_NOCRLF) != LOGFILE_OPTION_TYPE.LOG_OPT_NOCRLF)
                {
                    CRLF = Environment.NewLine;
                }


                // Protect the streamwriter resource from multiple threads.  //
                lock (mLogStream)
                {

                    if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE) == LOGFILE_OPTION_TYPE.LOG_OPT_CONSOLE)
                    {
                        if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_NOCONSOLEEXTENSION) == LOGFILE_OPTION_TYPE.LOG_OPT_NOCONSOLEEXTENSION)
                        {
                            Console.Write(MessageExtras + Message + CRLF);
                        }
                        else
                        {
                            if (this.mConsoleIdentifier.Length == 0)
                            {
                                Console.Write(MessageExtras + " " + Message + CRLF);
                            }
                            else
                            {
                                Console.Write(MessageExtras + mConsoleIdentifier.PadRight(3) + " " + Message + CRLF);
                            }
                        }
                    }
                    try
                    {
                        // Other processes append to the same file, so the position is moved to the
                        // end before each write.
                        mLogStream.BaseStream.Seek(0, SeekOrigin.End);
                        mLogStream.Write(MessageExtras + Message + CRLF);
                    }
                    catch (Exception)
                    {

                    }

                }
                // Returns true even when the file write was swallowed above.
                return true;
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                mMutex.ReleaseMutex();
            }
        }

        /// <summary>
        /// This will delete any files which are older than the threshold days previous
        /// </summary>
        private void PurgeOldLogFiles()
        {
            DateTime dtLocal = DateTime.Now;
            string search_pattern = string.Empty;
            try
            {
                // Zero retention keeps every file.
                if (mDaysRetention == 0)
                {
                    return;
                }
                // If directory doesn't exist, then exit (Nothing to purge)
                if (!Directory.Exists(mLogPath))
                {
                    return;
                }

                // Find todate 00:00:00 //
                dtLocal = dtLocal.Date;

                // Calculate todays date minus days retention //
                dtLocal = dtLocal.AddDays(-mDaysRetention);

                // Request files with different file patterns depending on the naming convention selected //
                if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_USE_NAME_AS_PREFIX) == 0)
                {
                    // Matches files named by OpenTodaysLogfile, whose names hold a yyyy-MM-dd
                    // date.
                    search_pattern = "*" + mPostFilename + "." + mFileExtension;
                }
                else
                {
                    search_pattern = mFileExtension + "_*.log";
                }

                char[] digit = "0123456789".ToCharArray();
                StringBuilder builder = new StringBuilder();
                string temp;
                int startlocation = 0;
                bool scanning = false;
                int P;
                bool found;
                int Year = 0;
                int Month = 0;
                int Day = 0;

                System.DateTime dtCreationDate = System.DateTime.Now;

                // For all files which match the filename search pattern  //
                foreach (string fname in Directory.GetFiles(mLogPath, search_pattern))
                {
                    try
                    {
                        startlocation = 0;
                        scanning = true;
                        found = false;
                        // Scans the full path for the first place where digits sit at offsets 0-3,
                        // 5-6 and 8-9, i.e. a yyyy?MM?dd shape; the separators are not checked.
                        while (scanning)
                        {
                            builder.Length = 0;
                            startlocation = fname.IndexOfAny(digit, startlocation);
                            if (startlocation < 0)
                            {
                                found = false;
                                scanning = false;
                                break;
                            }
                            found = true;
                            for (P = startlocation; P <= (startlocation + 3); P++)
                            {
                                // Indexing past the end throws; the per-file catch then skips that
                                // file.
                                if (char.IsDigit(fname[P])) { builder.Append(fname[P]); } else { found = false; break; }
                            }
                            // -05
                            if (found)
                            {
                                for (P = (startlocation + 5); P <= (startlocation + 6); P++)
                                {
                                    if (char.IsDigit(fname[P])) { builder.Append(fname[P]); } else { found = false; break; }
                                }
                            }
                            // -05
                            if (found)
                            {
                                for (P = (startlocation + 8); P <= (startlocation + 9); P++)
                                {
                                    if (char.IsDigit(fname[P])) { builder.Append(fname[P]); } else { found = false; break; }
                                }
                            }

                            if (found)
                            {
                                scanning = false;
                            }
                            else
                            {
                                // On a partial match the scan resumes one character later.
                                startlocation++;
                            }

                        }

                        if (found == true)
                        {
                            temp = builder.ToString();

                            Year = System.Convert.ToInt32(temp.Substring(0, 4));
                            Month = System.Convert.ToInt32(temp.Substring(4, 2));
                            Day = System.Convert.ToInt32(temp.Substring(6, 2));
                            // An impossible date such as month 13 throws and the file is kept.
                            dtCreationDate = new System.DateTime(Year, Month, Day);

                            if (dtCreationDate < dtLocal)
                            {
                                File.Delete(fname);
                            }
                        }

                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception)
            {

            }
        }

        /// <summary>
        /// This is called at the start of each new day - Outputs the Header Details
        /// </summary>
        /// <param name="Today"></param>
        private bool OpenTodaysLogfile(DateTime Today)
        {
            string logFilename = string.Empty;
            bool PrintHeader = false;

            // Closes yesterday's handles first so only one file is held open.
            if (mLogStream != null)
            {
                mLogStream.Close();
                mLogStream = null;
            }
            if (mLogFile != null)
            {
                mLogFile.Close();
                mLogFile = null;
            }

            if ((mOptions & LOGFILE_OPTION_TYPE.LOG_OPT_USE_NAME_AS_PREFIX) == LOGFILE_OPTION_TYPE.LOG_OPT_USE_NAME_AS_PREFIX)
            {
                // Calculate filename depending on if Postfilename has been specified or not. //
                logFilename = mLogPath + "\\" + mFileExtension
                                            + "_" + Today.ToString("yyyy-MM-dd") + ".log";
            }
            else
            {
                // Calculate filename depending on if Postfilename has been specified or not. //
                if (mPostFilename.Length == 0)
                {
                    logFilename = mLogPath + "\\" + Today.ToString("yyyy-MM-dd")
                                          + "."
                                          + mFileExtension;
                }
                else
                {
                    logFilename = mLogPath + "\\" + Today.ToString("yyyy-MM-dd")
                                            + " "
                                            + mPostFilename
                                            + "."
                                            + mFileExtension;
                }
            }
            // Checked before opening because Append creates the file; the header goes only into a
            // newly created file.
            if (File.Exists(logFilename) == false)
            {
                PrintHeader = true;
            }

            try
            {
                // Append mode and FileShare.ReadWrite let other processes hold the same file open
                // for writing too.
                mLogFile = new FileStream(logFilename, FileMode.Append, FileAccess.Write, FileShare.ReadWrite);
                mLogStream = new StreamWriter(mLogFile);
                // AutoFlush makes each line reach the file at once, which matters when processes
                // interleave.
                mLogStream.AutoFlush = true;
            }
            catch (System.IO.IOException)
            {
                return false;
            }
            catch (Exception)
            {
                return false;
            }

            if (PrintHeader)
            {
                // A null header writes nothing.
                if (mLogHeader != null)
                {
                    mLogStream.WriteLine(mLogHeader);
                    mLogStream.Flush();
                }
            }
            return true;
        }


    }
}
