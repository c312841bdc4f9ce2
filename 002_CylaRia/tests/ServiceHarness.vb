Imports Xunit

' The tests share the service's globals, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts and stops the service through OnStart and OnStop, as mono-service does; logs go to a
''' folder of the test's own, and the settings are reset when the test ends.
''' </summary>
Public MustInherit Class ServiceTestBase
    Implements IDisposable

    Protected ReadOnly Service As New ServiceUnderTest
    Protected ReadOnly LogFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "CylaRiaTests-" & System.Guid.NewGuid.ToString("N"))

    ''' <summary>The registrations file beside CylaRia.exe (gApplicationPath once started).</summary>
    Protected ReadOnly RegistrationsFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Main_Service).Assembly.Location), App.Text.StringTable.LazyString1715())

    Protected Sub New()
        Settings.Reset()
        Settings.LoggingPath = LogFolder & IO.Path.DirectorySeparatorChar
        IO.File.Delete(RegistrationsFile)
    End Sub

    Friend Shared ReadOnly Property Settings As Global.CylaRia.My.MySettings
        Get
            Return Global.CylaRia.My.MySettings.Default
        End Get
    End Property

    Protected Function ServiceLog() As String
        Dim sText As String = String.Empty
        For Each sFile In IO.Directory.GetFiles(LogFolder, "*Service.txt", IO.SearchOption.AllDirectories)
            Using oReader As New IO.StreamReader(New IO.FileStream(sFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
                sText &= oReader.ReadToEnd
            End Using
        Next
        Return sText
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Service.StopService()
        Settings.Reset()
        Try
            IO.Directory.Delete(LogFolder, True)
        Catch
        End Try
    End Sub
End Class

Public Class ServiceUnderTest
    Inherits Main_Service
    Private bStarted As Boolean = False

    Public Sub StartService()
        OnStart(Nothing)
        bStarted = True
    End Sub

    Public Sub StopService()
        If bStarted Then OnStop()
        bStarted = False
    End Sub
End Class
