Imports System.IO
Imports System.IO.Compression
Imports System.Xml
Imports ArchiveQueueUpload
Imports ArchiveQueueUpload.PelvoLio.Library.Log
Imports Xunit

' One class, so the tests that switch the Chilkat stand-in never run side by side.
Public Class UploadArchiveTests
    Implements IDisposable

    Private ReadOnly workFolder As String = Path.Combine(Path.GetTempPath(), "aqu-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly outputFolder As String

    Public Sub New()
        Directory.CreateDirectory(workFolder)
        outputFolder = Path.Combine(workFolder, "out")
        Directory.CreateDirectory(outputFolder)
        Main.hLog = New LogFile()
        Main.hLog.Open(workFolder, "Archive queue upload", "txt", 7, LogFile.LOGFILE_LEVEL_TYPE.LOG_NORMAL, LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_TIME)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Chilkat.Zip.AcceptUnlockForTests(False)
        Main.hLog.Close()
        Directory.Delete(workFolder, True)
    End Sub

    Private Function LogText() As String
        Main.hLog.Close()
        Dim text As String = String.Join(vbLf, Directory.GetFiles(workFolder, "*.txt").Select(Function(f) File.ReadAllText(f)))
        Main.hLog.Open(workFolder, "Archive queue upload", "txt", 7, LogFile.LOGFILE_LEVEL_TYPE.LOG_NORMAL, LogFile.LOGFILE_OPTION_TYPE.LOG_OPT_TIME)
        Return text
    End Function

    ' index.xml with two calls; the second call's audio sits in a sub-folder. Entries left out of
    ' "audio" are not put in the zip.
    Private Function BuildArchive(ParamArray audio As String()) As String
        Dim zipFilename As String = Path.Combine(workFolder, "archive.zip")
        Using archive As ZipArchive = ZipFile.Open(zipFilename, ZipArchiveMode.Create)
            Using w As New StreamWriter(archive.CreateEntry("index.xml").Open())
                w.Write("<calls timezone=""UTC"">" &
                        "<call><datetime>2026-03-04 10:11:12</datetime><durationsec>42</durationsec>" &
                        "<caller name=""Reception"" phonenumber=""2001"" codec=""PCMA""><keypresses><keypress timems=""1500"" key=""5""/></keypresses></caller>" &
                        "<destination>01632960123 (Customer)</destination><filename>a1.wav</filename></call>" &
                        "<call><startdatetime>2026-03-04 11:00:00</startdatetime><durationseconds>7</durationseconds>" &
                        "<caller>2002</caller><filename>calls/b2.wav</filename></call>" &
                        "</calls>")
            End Using
            For Each name As String In audio
                Using s As Stream = archive.CreateEntry(name).Open()
                    s.Write(New Byte() {1, 2, 3, CByte(name.Length)}, 0, 4)
                End Using
            Next
        End Using
        Return zipFilename
    End Function

    <Fact>
    Public Sub QueuesEachCallsAudioAndRecord()
        Chilkat.Zip.AcceptUnlockForTests(True)
        TaskArchiveModule.UploadArchive(BuildArchive("a1.wav", "calls/b2.wav"), outputFolder)

        Assert.Equal(New Byte() {1, 2, 3, 6}, File.ReadAllBytes(Path.Combine(outputFolder, "a1.wav")))
        Assert.Equal(New Byte() {1, 2, 3, 12}, File.ReadAllBytes(Path.Combine(outputFolder, "b2.wav")))

        Dim first As New XmlDocument()
        first.Load(Path.Combine(outputFolder, "a1.xml"))
        Dim expectedStart As Date = New Date(2026, 3, 4, 10, 11, 12, DateTimeKind.Local).ToUniversalTime()
        Assert.Equal(expectedStart.ToString("yyyy-MM-dd, H:mm:ss"), first.SelectSingleNode("/call/@startdatetimeutc").Value)
        Assert.Equal("42", first.SelectSingleNode("/call/@durationsec").Value)
        Assert.Equal("Reception", first.SelectSingleNode("/call/caller/@name").Value)
        Assert.Equal("2001", first.SelectSingleNode("/call/caller/@phonenumber").Value)
        Assert.Equal("5", first.SelectSingleNode("/call/caller/keypresses/keypress/@key").Value)
        Assert.Equal("01632960123", first.SelectSingleNode("/call/destination/@phonenumber").Value)
        Assert.Equal("Customer", first.SelectSingleNode("/call/destination/@name").Value)
        Assert.Equal("a1.wav", first.SelectSingleNode("/call/processed/@filename").Value)

        Dim second As New XmlDocument()
        second.Load(Path.Combine(outputFolder, "b2.xml"))
        Assert.Equal("7", second.SelectSingleNode("/call/@durationsec").Value)
        Assert.Equal("2002", second.SelectSingleNode("/call/caller/@phonenumber").Value)
        Assert.Equal("b2.wav", second.SelectSingleNode("/call/processed/@filename").Value)
    End Sub

    <Fact>
    Public Sub AudioMissingFromZipSkipsOnlyThatCall()
        Chilkat.Zip.AcceptUnlockForTests(True)
        TaskArchiveModule.UploadArchive(BuildArchive("a1.wav"), outputFolder)

        Assert.True(File.Exists(Path.Combine(outputFolder, "a1.xml")))
        Assert.False(File.Exists(Path.Combine(outputFolder, "b2.xml")))
        Assert.Contains("unable to find audio attachment 'calls\b2.wav' in zip file", LogText())
    End Sub

    <Fact>
    Public Sub RejectsBadArguments()
        Chilkat.Zip.AcceptUnlockForTests(True)
        Dim zipFilename As String = BuildArchive("a1.wav", "calls/b2.wav")
        Dim notZip As String = Path.ChangeExtension(zipFilename, ".rar")
        File.Copy(zipFilename, notZip)

        Assert.Equal("no zip file found at '" & zipFilename & ".missing'", Assert.Throws(Of Exception)(Sub() TaskArchiveModule.UploadArchive(zipFilename & ".missing", outputFolder)).Message)
        Assert.Equal("archive must be a zip format", Assert.Throws(Of Exception)(Sub() TaskArchiveModule.UploadArchive(notZip, outputFolder)).Message)
        Assert.Equal("output path doesn't exist", Assert.Throws(Of Exception)(Sub() TaskArchiveModule.UploadArchive(zipFilename, Path.Combine(workFolder, "nowhere"))).Message)
        Assert.Empty(Directory.GetFiles(outputFolder))
        ' The tool tells its caller that the upload failed.
        Main.Main({zipFilename & ".missing", outputFolder})
        Assert.Equal(1, Environment.ExitCode)
        Environment.ExitCode = 0
    End Sub

    <Fact>
    Public Sub UnlockRefusedByDefault()
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() TaskArchiveModule.UploadArchive(BuildArchive("a1.wav", "calls/b2.wav"), outputFolder))
        Assert.Equal("unable to unlock chilkat library with key", ex.Message)
        Assert.Empty(Directory.GetFiles(outputFolder))
    End Sub

    ' A holder that shares the log (another process, here a thread) ends while it holds the log's
    ' mutex: the next line is still written, and the mutex is let go for the other writers.
    <Fact>
    Public Sub LogWritesOnAfterAHolderOfItsMutexEndedWithoutReleasingIt()
        Dim oMutex As Threading.Mutex = CType(GetType(LogFile).GetField("mMutex", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Main.hLog), Threading.Mutex)
        Dim oHolder As New Threading.Thread(Sub() oMutex.WaitOne())
        oHolder.Start()
        oHolder.Join()
        Main.hLog.LogNormal("first line")
        Dim oWriter As New Threading.Thread(Sub() Main.hLog.LogNormal("second line"))
        oWriter.Start()
        oWriter.Join()

        Dim text As String = LogText()
        Assert.Contains("first line", text)
        Assert.Contains("second line", text)
    End Sub

End Class
