Imports System.IO
Imports System.IO.Pipes
Imports System.Reflection
Imports System.ServiceProcess
Imports ServiceTrayInterface
Imports System.Threading
Imports System.Timers

''' <summary>
''' Exposed to the tray tool through .NET Remoting as a MarshalByRefObject, so calls run in the
''' service process. Each setter writes My.Settings and saves it at once, and most log the new
''' value.
''' </summary>
Public Class SystemTrayServerClass : Inherits MarshalByRefObject : Implements TrayInterface

    ''' <summary>
    ''' Domain or Server name that should be used to verify transmissions. Blank if it should match the domain and username
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UploadDomainName As String Implements TrayInterface.UploadDomainName
        Get
            Return My.Settings.UploadDomainName
        End Get
        Set(value As String)
            My.Settings.UploadDomainName = value
            My.Settings.Save()
            hLog.LogNormal("Upload domain is set to " & value & ".")
            ' Settings that affect the connection to the upload server set both flags on the
            ' upload monitor. Nothing is flagged when the monitor has not been created.
            If oUploadMonitor IsNot Nothing Then
                oUploadMonitor.mForceupload = True
                oUploadMonitor.mForcePing = True    'This will cause us to do a ping test with the server then the Post test immediately instead of waiting until the next minute
            End If
        End Set
    End Property

    ''' <summary>
    ''' Username that is required to post files
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UploadUsername As String Implements TrayInterface.UploadUsername
        Get
            Return My.Settings.UploadUsername
        End Get
        Set(value As String)
            My.Settings.UploadUsername = value
            My.Settings.Save()
            hLog.LogNormal("Upload username is set to " & value & ".")
            If oUploadMonitor IsNot Nothing Then
                oUploadMonitor.mForceupload = True
                oUploadMonitor.mForcePing = True    'This will cause us to do a ping test with the server then the Post test immediately instead of waiting until the next minute
            End If
        End Set
    End Property

    ''' <summary>
    ''' Password that is required to post files
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UploadPassword As String Implements TrayInterface.UploadPassword
        Get
            Return My.Settings.UploadPassword
        End Get
        Set(value As String)
            My.Settings.UploadPassword = value
            My.Settings.Save()
            ' Password setters log only that the value changed, never the value itself.
            hLog.LogNormal("Upload password has been changed")
            If oUploadMonitor IsNot Nothing Then
                oUploadMonitor.mForceupload = True
                oUploadMonitor.mForcePing = True    'This will cause us to do a ping test with the server then the Post test immediately instead of waiting until the next minute
            End If
        End Set
    End Property

    ''' <summary>
    ''' The location of this server so uploads can be filtered by location
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property Location As String Implements TrayInterface.Location
        Get
            Return My.Settings.Location
        End Get
        Set(value As String)
            My.Settings.Location = value
            My.Settings.Save()
            hLog.LogNormal("Location is set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' By default should we record calls? With the Mitel and EthernetMonitor engine we monitor the ethernet of all calls.
    ''' This field indicates if the call recording should be delayed (false) until the R key is pressed, or it
    ''' starts recording right away (true).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property KeypadRecordDefaultEnabled As Boolean Implements TrayInterface.KeypadRecordDefaultEnabled
        Get
            Return My.Settings.KeypadRecordDefaultEnabled
        End Get

        Set(value As Boolean)
            My.Settings.KeypadRecordDefaultEnabled = value
            My.Settings.Save()
            hLog.LogNormal("KeypadRecordDefaultEnabled has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' Should a very quiet tone be played over the audio when we are paused by the user? (Some may find this offensive)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property KeypadRecordOverlayToneOnPause As Boolean Implements TrayInterface.KeypadRecordOverlayToneOnPause
        Get
            Return My.Settings.KeypadRecordOverlayToneOnPause
        End Get

        Set(value As Boolean)
            My.Settings.KeypadRecordOverlayToneOnPause = value
            My.Settings.Save()
            hLog.LogNormal("KeypadRecordOverlayToneOnPause has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' What keys are used to start/resume recording? A string of keys (i.e. "R*"). Set to empty string "" to disable the start feature
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property KeypadRecordStartResumeButton As String Implements TrayInterface.KeypadRecordStartResumeButton
        Get
            Return My.Settings.KeypadRecordStartResumeButton
        End Get

        Set(value As String)
            My.Settings.KeypadRecordStartResumeButton = value
            My.Settings.Save()
            hLog.LogNormal("KeypadRecordStartResumeButton has been set to " & value & ".")
        End Set
    End Property

    ''' <summary>
    ''' What keys are used to pause recording? A string of keys (i.e. "#"). Set to empty string "" to disable the pause feature
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property KeypadRecordPauseButton As String Implements TrayInterface.KeypadRecordPauseButton
        Get
            Return My.Settings.KeypadRecordPauseButton
        End Get

        Set(value As String)
            My.Settings.KeypadRecordPauseButton = value
            My.Settings.Save()
            hLog.LogNormal("KeypadRecordPauseButton has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' Should we include incomplete calls in the total number of current calls? (they use their own thread so we can track them separately as well)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property IncludeIncompleteCallsInTotal As Boolean Implements TrayInterface.IncludeIncompleteCallsInTotal
        Get
            Return My.Settings.IncludeIncompleteCallsInTotal
        End Get

        Set(value As Boolean)
            My.Settings.IncludeIncompleteCallsInTotal = value
            My.Settings.Save()
            ' Only the log text differs between the two branches; the saved value is the same
            ' either way.
            If value Then
                hLog.LogNormal("IncludeIncompleteCallsInTotal enabled")
            Else
                hLog.LogNormal("IncludeIncompleteCallsInTotal disabled")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Earliest time for a valid upload
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UploadTimeStart As String Implements TrayInterface.UploadTimeStart
        Get
            Return My.Settings.UploadTimeStart
        End Get
        Set(value As String)
            Dim d As Date = Nothing
            ' A value that Date.TryParse rejects is dropped without an error or a log line, and
            ' the old window stays in force. An accepted value is stored as the original string,
            ' not the parsed Date.
            If Date.TryParse(value, d) Then
                My.Settings.UploadTimeStart = value
                My.Settings.Save()
                hLog.LogNormal("UploadTimeStart has been set to " & value & ".")
                ' Changing the upload window sets mForceupload but not mForcePing, because the
                ' connection settings are unchanged.
                If oUploadMonitor IsNot Nothing Then
                    oUploadMonitor.mForceupload = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Latest time for a valid upload
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property UploadTimeStop As String Implements TrayInterface.UploadTimeStop
        Get
            Return My.Settings.UploadTimeStop
        End Get
        Set(value As String)
            Dim d As Date = Nothing
            ' Same rule as UploadTimeStart: an unparsable value is ignored, and an accepted one is
            ' stored as given.
            If Date.TryParse(value, d) Then
                My.Settings.UploadTimeStop = value
                My.Settings.Save()
                hLog.LogNormal("UploadTimeStop has been set to " & value & ".")
                If oUploadMonitor IsNot Nothing Then
                    oUploadMonitor.mForceupload = True
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Folder that logs will be written to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property LoggingPath As String Implements TrayInterface.LoggingPath
        Get
            Return My.Settings.LoggingPath
        End Get

        Set(value As String)
            My.Settings.LoggingPath = value
            My.Settings.Save()
            hLog.LogNormal("LoggingPath has been set to " & value & ".")
        End Set
    End Property

    ''' <summary>
    ''' Should we also write debug as well as normal information into the log?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property LoggingDebug As Boolean Implements TrayInterface.LoggingDebug
        Get
            Return My.Settings.LoggingDebug
        End Get

        Set(value As Boolean)
            My.Settings.LoggingDebug = value
            My.Settings.Save()
            If value Then
                hLog.LogNormal("LoggingDebug has been enabled.")
            Else
                hLog.LogNormal("LoggingDebug has been disabled.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' How many days to keep log files before automatically removing them
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property LoggingRetentionDays As Integer Implements TrayInterface.LoggingRetentionDays
        Get
            Return My.Settings.LoggingRetentionDays
        End Get

        Set(value As Integer)
            ' No lower bound is checked here, so zero or a negative number is saved as given.
            My.Settings.LoggingRetentionDays = value
            My.Settings.Save()
            hLog.LogNormal("LoggingRetentionDays has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' Should we write the raw Streams to a pcap Voip file?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property WritePcapVoIP As Boolean Implements TrayInterface.WritePcapVoIP
        Get
            Return My.Settings.WritePcapVoIP
        End Get

        Set(value As Boolean)
            My.Settings.WritePcapVoIP = value
            My.Settings.Save()
            If value Then
                hLog.LogNormal("WritePcapVoIP has been enabled.")
            Else
                hLog.LogNormal("WritePcapVoIP has been disabled.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Should we write the raw Streams to a pcap Other file?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property WritePcapOther As Boolean Implements TrayInterface.WritePcapOther
        Get
            Return My.Settings.WritePcapOther
        End Get

        Set(value As Boolean)
            My.Settings.WritePcapOther = value
            My.Settings.Save()
            If value Then
                hLog.LogNormal("WritePcapOther has been enabled.")
            Else
                hLog.LogNormal("WritePcapOther has been disabled.")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Name of the proxy server to use (if needed). Set to blank to not use a proxy server.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ProxyServername As String Implements TrayInterface.ProxyServername
        Get
            Return My.Settings.ProxyServername
        End Get
        Set(sName As String)
            My.Settings.ProxyServername = sName
            My.Settings.Save()
            hLog.LogNormal("ProxyServername has been set to " & sName & ".")
            If oUploadMonitor IsNot Nothing Then
                oUploadMonitor.mForceupload = True
                oUploadMonitor.mForcePing = True    'This will cause us to do a ping test with the server then the Post test immediately instead of waiting until the next minute
            End If
        End Set
    End Property

    ''' <summary>
    ''' Port to access on the proxy server
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ProxyPort As Integer Implements TrayInterface.ProxyPort
        Get
            Return My.Settings.ProxyPort
        End Get
        Set(nPort As Integer)
            ' No range check is made on the port before it is saved.
            My.Settings.ProxyPort = nPort
            My.Settings.Save()
            hLog.LogNormal("ProxyPort has been set to " & nPort.ToString & ".")
            If oUploadMonitor IsNot Nothing Then
                oUploadMonitor.mForceupload = True
                oUploadMonitor.mForcePing = True    'This will cause us to do a ping test with the server then the Post test immediately instead of waiting until the next minute
            End If

        End Set
    End Property

    ''' <summary>
    ''' Domain that is required for proxy server
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ProxyAuthDomain As String Implements TrayInterface.ProxyAuthDomain
        Get
            Return My.Settings.ProxyAuthDomain
        End Get
        Set(sDomain As String)
            My.Settings.ProxyAuthDomain = sDomain
            My.Settings.Save()
            hLog.LogNormal("ProxyAuthDomain has been set to " & sDomain & ".")
            If oUploadMonitor IsNot Nothing Then
                oUploadMonitor.mForceupload = True
                oUploadMonitor.mForcePing = True    'This will cause us to do a ping test with the server then the Post test immediately instead of waiting until the next minute
            End If
        End Set
    End Property

    ''' <summary>
    ''' Username Required for proxy server
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ProxyAuthUsername As String Implements TrayInterface.ProxyAuthUsername
        Get
            Return My.Settings.ProxyAuthUsername
        End Get
        Set(sUsername As String)
            My.Settings.ProxyAuthUsername = sUsername
            My.Settings.Save()
            hLog.LogNormal("ProxyAuthUsername has been set to " & sUsername & ".")
            If oUploadMonitor IsNot Nothing Then
                oUploadMonitor.mForceupload = True
                oUploadMonitor.mForcePing = True    'This will cause us to do a ping test with the server then the Post test immediately instead of waiting until the next minute
            End If
        End Set
    End Property

    ''' <summary>
    ''' Password required for proxy server
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ProxyAuthPassword As String Implements TrayInterface.ProxyAuthPassword
        Get
            Return My.Settings.ProxyAuthPassword
        End Get
        Set(sPassword As String)
            My.Settings.ProxyAuthPassword = sPassword
            My.Settings.Save()
            ' The value is not logged, only that it changed.
            hLog.LogNormal("ProxyAuthPassword has been changed.")
            If oUploadMonitor IsNot Nothing Then
                oUploadMonitor.mForceupload = True
                oUploadMonitor.mForcePing = True    'This will cause us to do a ping test with the server then the Post test immediately instead of waiting until the next minute
            End If
        End Set
    End Property

    ''' <summary>
    ''' Required to also capture RTP packets (in addition to SIP) over the LAN? (required for SIPRec or local-only CallHandling detection)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property LANRawRTP As Boolean Implements TrayInterface.LANRawRTP
        Get
            Return My.Settings.LANRawRTP
        End Get

        Set(value As Boolean)
            My.Settings.LANRawRTP = value
            My.Settings.Save()
            hLog.LogNormal("LANRawRTP has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' Packet filter to use to on the LAN to reduce how many packets we see before looking at the contents. Example 'sip && udp port 5060'  for sip or PROTOS (like ONVOY) on port 5060
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property LANPacketFilter As String Implements TrayInterface.LANPacketFilter
        Get
            Return My.Settings.LANPacketFilter
        End Get

        Set(value As String)
            My.Settings.LANPacketFilter = value
            My.Settings.Save()
            hLog.LogNormal("LANPacketFilter has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' The folder to move calls to once they have been uploaded.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ArchiveLocalPath As String Implements TrayInterface.ArchiveLocalPath
        Get
            Return My.Settings.ArchiveLocalPath
        End Get
        Set(value As String)
            My.Settings.ArchiveLocalPath = value
            My.Settings.Save()
            hLog.LogNormal("ArchiveLocalPath has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' The total size we allow the archived files to take up (in bytes)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ArchiveMaxSizeBytes As Long Implements TrayInterface.ArchiveMaxSizeBytes
        Get
            Return My.Settings.ArchiveMaxSizeBytes
        End Get

        Set(value As Long)
            My.Settings.ArchiveMaxSizeBytes = value
            My.Settings.Save()
            ' "N0" adds group separators using the current culture, e.g. 1073741824 is logged as
            ' "1,073,741,824".
            hLog.LogNormal("ArchiveMaxSizeBytes has been set to " & value.ToString("N0") & ".")
        End Set
    End Property

    ''' <summary>
    ''' How many simulataneous upload tasks can we have (each one uses a new thread to upload the file).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property ConcurrentUploadThreads As Integer Implements TrayInterface.ConcurrentUploadThreads
        Get
            Return My.Settings.ConcurrentUploadThreads
        End Get

        Set(value As Integer)
            My.Settings.ConcurrentUploadThreads = value
            My.Settings.Save()
            ' "N0" formats the count with group separators and no decimals.
            hLog.LogNormal("ConcurrentUploadThreads has been set to " & value.ToString("N0") & ".")
        End Set
    End Property

    ''' <summary>
    ''' The port number to use to listen for SIPREC (UDP) commands from the SBC. Must be unique per appliance.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SIPRECUDPPort As String Implements TrayInterface.SIPRECUDPPort
        Get
            Return My.Settings.SIPRECUDPPort
        End Get

        Set(value As String)
            ' The port is kept as a string and saved as given, with no parsing or range check
            ' here.
            My.Settings.SIPRECUDPPort = value
            My.Settings.Save()
            hLog.LogNormal("SIPRECUDPPort has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' The port number to use to listen for SIPREC (TCP) commands from the SBC. Must be unique per appliance.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SIPRECTCPPort As String Implements TrayInterface.SIPRECTCPPort
        Get
            Return My.Settings.SIPRECTCPPort
        End Get

        Set(value As String)
            ' The port is kept as a string and saved as given, with no parsing or range check
            ' here.
            My.Settings.SIPRECTCPPort = value
            My.Settings.Save()
            hLog.LogNormal("SIPRECTCPPort has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' The IP address of the endpoint we can use to connect to the server
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SIPRECEndpointIPAddress As String Implements TrayInterface.SIPRECEndpointIPAddress
        Get
            Return My.Settings.SIPRECEndpointIPAddress
        End Get

        Set(value As String)
            My.Settings.SIPRECEndpointIPAddress = value
            My.Settings.Save()
            hLog.LogNormal("SIPRECEndpointIPAddress has been set to " & value.ToString & ".")
            ' Sets bDetectNow on oMachineMonitor so detection runs now for the new endpoint
            ' address.
            oMachineMonitor.bDetectNow = True
        End Set
    End Property

    ''' <summary>
    ''' The filename (saved into the current directory) of the SSL/TLS certificate (x509 format)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SIPRECTLSCertificatePfxFilename As String Implements TrayInterface.SIPRECTLSCertificatePfxFilename
        Get
            Return My.Settings.SIPRECTLSCertificatePfxFilename
        End Get

        Set(value As String)
            My.Settings.SIPRECTLSCertificatePfxFilename = value
            My.Settings.Save()
            hLog.LogNormal("SIPRECTLSCertificatePfxFilename has been set to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' The password of the SSL/TLS certificate (x509 format)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SIPRECTLSCertificatePfxPassword As String Implements TrayInterface.SIPRECTLSCertificatePfxPassword
        Get
            Return My.Settings.SIPRECTLSCertificatePfxPassword
        End Get

        Set(value As String)
            My.Settings.SIPRECTLSCertificatePfxPassword = value
            My.Settings.Save()
            ' The value is not logged, only that it was updated.
            hLog.LogNormal("SIPRECTLSCertificatePfxPassword password is updated.")
        End Set
    End Property

    ''' <summary>
    ''' The JSON string of remote captures to execute
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property RemoteCaptureListJSON As String Implements TrayInterface.RemoteCaptureListJSON
        Get
            Return My.Settings.RemoteCaptureListJSON
        End Get

        Set(value As String)
            My.Settings.RemoteCaptureListJSON = value
            My.Settings.Save()
            hLog.LogNormal("RemoteCaptureListJSON has been changed to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' Packet filter to use to on the LAN to reduce how many packets we see before looking at the contents. Example 'sip'
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property RemoteCapturePacketFilter As String Implements TrayInterface.RemoteCapturePacketFilter
        Get
            Return My.Settings.RemoteCapturePacketFilter
        End Get

        Set(value As String)
            My.Settings.RemoteCapturePacketFilter = value
            My.Settings.Save()
            hLog.LogNormal("RemoteCapturePacketFilter has been changed to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' The URL to listen to just like our NetsapiensEndpoint, but we handle each remote system separatly and load the settings from a JSON file on the endpoint instead of getting them on the command line
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property NetsapiensEndpointListenURL As String Implements TrayInterface.NetsapiensEndpointListenURL
        Get
            Return My.Settings.NetsapiensEndpointListenURL
        End Get

        Set(value As String)
            My.Settings.NetsapiensEndpointListenURL = value
            My.Settings.Save()
            hLog.LogNormal("NetsapiensEndpointListenURL has been changed to " & value.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' These are regEx's that should replace parts of the number that we extract (i.e.switch @localhost.name to @option.server for oSwitch, etc...)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property NumberReplaceRegEx As KeyValuePair(Of String, String)() Implements TrayInterface.NumberReplaceRegEx
        Get
            ' If either collection was never saved, an empty array is returned rather than
            ' Nothing, so callers can iterate without a null check.
            If My.Settings.NumberReplaceRegExMatch Is Nothing OrElse My.Settings.NumberReplaceRegExReplace Is Nothing Then
                Return (New List(Of KeyValuePair(Of String, String))).ToArray
            End If

            Dim vReturn As New List(Of KeyValuePair(Of String, String))
            For i As Integer = 0 To My.Settings.NumberReplaceRegExMatch.Count - 1
                ' Pairs are built only up to the shorter of the two collections. For example, 3
                ' match entries and 2 replace entries give 2 pairs, and the third match is left
                ' out.
                If i < My.Settings.NumberReplaceRegExReplace.Count Then _
                vReturn.Add(New KeyValuePair(Of String, String)(My.Settings.NumberReplaceRegExMatch(i), My.Settings.NumberReplaceRegExReplace(i)))
            Next
            Return vReturn.ToArray
        End Get

        Set(value As KeyValuePair(Of String, String)())
            If My.Settings.NumberReplaceRegExMatch Is Nothing Then My.Settings.NumberReplaceRegExMatch = New Specialized.StringCollection()
            If My.Settings.NumberReplaceRegExReplace Is Nothing Then My.Settings.NumberReplaceRegExReplace = New Specialized.StringCollection()

            ' Both collections are cleared and refilled in the same loop, so entry i of the match
            ' list stays paired with entry i of the replace list. The value passed in must not be
            ' Nothing.
            My.Settings.NumberReplaceRegExMatch.Clear()
            My.Settings.NumberReplaceRegExReplace.Clear()

            For Each kvp As KeyValuePair(Of String, String) In value
                My.Settings.NumberReplaceRegExMatch.Add(kvp.Key)
                My.Settings.NumberReplaceRegExReplace.Add(kvp.Value)
            Next

            My.Settings.Save()
            hLog.LogNormal("NumberReplaceRegEx has been updated with " & value.Length.ToString("N0") & " items.")
        End Set
    End Property


    ''' <summary>
    ''' For the status section of the screen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property CallsCurrentlyRecording As Integer Implements TrayInterface.CallsCurrentlyRecording
        Get
            ' Returns 0 when the ethernet monitor has not been created, so a stopped monitor looks
            ' the same as no calls.
            If oEthernetMonitor IsNot Nothing Then Return oEthernetMonitor.CallsCurrentlyRecording
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Total calls accross all adapters (restarts at midnight)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property CallsToday As Integer Implements TrayInterface.CallsToday
        Get
            ' Returns 0 when the ethernet monitor has not been created.
            If oEthernetMonitor IsNot Nothing Then Return oEthernetMonitor.CallsToday
            Return 0
        End Get
    End Property

    Public ReadOnly Property UploadsPending As Integer Implements TrayInterface.UploadsPending
        Get
            ' Returns 0 when the upload monitor has not been created.
            If oUploadMonitor IsNot Nothing Then Return oUploadMonitor.UploadsPending
            Return 0
        End Get
    End Property

    Public ReadOnly Property UploadsIsPaused As Boolean Implements TrayInterface.UploadsIsPaused
        Get
            ' Paused here means only that the current time is outside the upload window, as
            ' reported by the shared UploadMonitorClass.IsCurrentlyUploadTime. With no upload
            ' monitor it reports False.
            If oUploadMonitor IsNot Nothing Then Return Not UploadMonitorClass.IsCurrentlyUploadTime
            Return False
        End Get
    End Property

    Public Sub AcknowledgeAlarm(ByVal sName As String) Implements TrayInterface.AcknowledgeAlarm
        ' Ignored when the alarm list has not been created.
        If gAlarms IsNot Nothing Then gAlarms.AcknowledgeAlarm(sName)
    End Sub

    Public Property RecordingDisabled As Boolean Implements TrayInterface.RecordingDisabled
        Get
            Return gRecordingDisabled
        End Get
        Set(value As Boolean)
            ' This setter does not write My.Settings; the value is held only in
            ' gRecordingDisabled.
            gRecordingDisabled = value
            hLog.LogNormal("RecordingDisabled has been set to " & gRecordingDisabled.ToString & ".")
        End Set
    End Property

    ''' <summary>
    ''' The available adapters for monitoring
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ReadOnly Property AdaptersAvailable As KeyValuePair(Of String, String)() Implements TrayInterface.AdaptersAvailable
        Get
            ' Read from the shared EthernetMonitor.AvailableDeviceNames, so no monitor instance is
            ' needed.
            Return EthernetMonitor.AvailableDeviceNames()
        End Get
    End Property

    ''' <summary>
    ''' Which adapters should be monitored?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property AdapterNamesSelected As String() Implements TrayInterface.AdapterNamesSelected
        Get
            ' Nothing and an empty selection are kept apart. An unset value returns Nothing, while
            ' a saved empty ArrayList returns a zero-length array.
            If My.Settings.AdaptersSelected Is Nothing Then
                Return Nothing
            End If
            Dim vReturn As New List(Of String)
            For Each s As String In My.Settings.AdaptersSelected
                vReturn.Add(s)
            Next
            Return vReturn.ToArray()
        End Get
        Set(ByVal arrayAdapterNames As String())
            ' Nothing clears the setting, and a zero-length array saves an empty list. The two
            ' cases are logged as NULL and EMPTY so they can be told apart in the log.
            If arrayAdapterNames Is Nothing Then
                My.Settings.AdaptersSelected = Nothing
                hLog.LogNormal("AdapterNamesSelected has been set to NULL.")
            Else
                My.Settings.AdaptersSelected = New ArrayList()
                If arrayAdapterNames.Length = 0 Then
                    hLog.LogNormal("AdapterNamesSelected has been set to EMPTY.")
                Else
                    My.Settings.AdaptersSelected.AddRange(arrayAdapterNames)
                    hLog.LogNormal("AdapterNamesSelected has been set to " & String.Join(", ", arrayAdapterNames) & ".")
                End If
            End If
            My.Settings.Save()
        End Set
    End Property

#Region "Upgrade"
    Public ReadOnly Property ServerVersion As String Implements TrayInterface.ServerVersion
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString() & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString() & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Build.ToString() & "." & System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision.ToString()
        End Get
    End Property
    Public WriteOnly Property ForceUpload As Boolean Implements TrayInterface.ForceUpload
        Set(value As Boolean)
            ' Without an upload monitor the request is dropped and nothing is logged. Passing
            ' False clears a pending forced upload.
            If oUploadMonitor Is Nothing Then Exit Property
            hLog.LogNormal("ForceUpload has been set by TrayInterface")
            oUploadMonitor.mForceupload = value
        End Set
    End Property

    ''' <summary>
    '''For the options to reinstall to create a new service.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Reconfigure(ByVal bNeedsRemoveMitelIni As Boolean) Implements TrayInterface.Reconfigure
        ' All of the work is done in ReConfigureFunction; this method only passes the flag
        ' through.
        ReConfigureFunction(bNeedsRemoveMitelIni)
    End Sub

    Public Sub VerifyCredentials(ByVal sDomainName As String, ByVal sUsername As String, ByVal sPassword As String) Implements TrayInterface.VerifyCredentials
        'Verify the credentials are correct
        If sDomainName.Length = 0 Then Throw New Exception("Domain is required.")
        If sUsername.Length = 0 Then Throw New Exception("Username is required.")
        Try
            Call PelvoLioConnection.VerifyCredentials(sDomainName, sUsername, sPassword)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub
#End Region

    ReadOnly Property NextActiveAlarm As TrayInterface.AlarmClass Implements TrayInterface.NextActiveAlarm
        Get
            If gAlarms Is Nothing Then Return Nothing
            ' Only the single highest-priority active alarm is reported. The result is Nothing
            ' when there is no alarm list or no active alarm.
            Dim oAlarm As AlarmsClass.AlarmItemClass = gAlarms.GetHighestPriorityActive()
            If oAlarm Is Nothing Then Return Nothing
            ' The fields are copied into a new TrayInterface.AlarmClass, so the tray tool gets a
            ' snapshot. Later changes to the alarm item are not seen through it.
            Return New TrayInterface.AlarmClass() With {.DateTimeCreatedUTC = oAlarm.DateTimeCreatedUTC, .DateTimeSuspendedUntilUTC = oAlarm.DateTimeSuspendedUntilUTC, .Priority = oAlarm.Priority,
                                .Name = oAlarm.Name, .Description = oAlarm.Description, .ClickActionURL = oAlarm.ClickActionURL, .ClickActionAcknowledgeDuration = oAlarm.ClickActionAcknowledgeDuration}
        End Get
    End Property

#Region "TrayManager2"
    ''' <summary>
    ''' Do we add a TLS security for our SIP requests (potentially inboud and outbound)?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SIPRECTLSPort As String Implements TrayInterface.SIPRECTLSPort
        Get
            Return My.Settings.SIPRECTLSPort
        End Get
        Set(value As String)
            ' The port is kept as a string and saved as given, with no parsing or range check
            ' here.
            My.Settings.SIPRECTLSPort = value
            My.Settings.Save()
            hLog.LogNormal("SIPRECTLSPort is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property ICPAddress As String Implements TrayInterface.ICPAddress
        Get
            Return My.Settings.ICPAddress
        End Get
        Set(value As String)
            My.Settings.ICPAddress = value
            My.Settings.Save()
            hLog.LogNormal("ICPAddress is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property OIGAddress As String Implements TrayInterface.OIGAddress
        Get
            Return My.Settings.OIGAddress
        End Get
        Set(value As String)
            My.Settings.OIGAddress = value
            My.Settings.Save()
            hLog.LogNormal("OIGAddress is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property IsAdvancedHandler As Boolean Implements TrayInterface.IsAdvancedHandler
        Get
            Return My.Settings.IsAdvancedHandler
        End Get
        Set(value As Boolean)
            My.Settings.IsAdvancedHandler = value
            My.Settings.Save()
            hLog.LogNormal("IsAdvancedHandler is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property EventHandlerUrl As String Implements TrayInterface.EventHandlerUrl
        Get
            Return My.Settings.EventHandlerUrl
        End Get
        Set(value As String)
            My.Settings.EventHandlerUrl = value
            My.Settings.Save()
            hLog.LogNormal("EventHandlerUrl is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property ApplicationName As String Implements TrayInterface.ApplicationName
        Get
            Return My.Settings.ApplicationName
        End Get
        Set(value As String)
            My.Settings.ApplicationName = value
            My.Settings.Save()
            hLog.LogNormal("ApplicationName is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property ApplicationPassword As String Implements TrayInterface.ApplicationPassword
        Get
            Return My.Settings.ApplicationPassword
        End Get
        Set(value As String)
            My.Settings.ApplicationPassword = value
            My.Settings.Save()
            ' The value is not logged, only that it changed.
            hLog.LogNormal("ApplicationPassword has been changed.")
        End Set
    End Property



    Public Property CompanyName As String Implements TrayInterface.CompanyName
        Get
            Return My.Settings.CompanyName
        End Get
        Set(value As String)
            My.Settings.CompanyName = value
            My.Settings.Save()
            hLog.LogNormal("CompanyName is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property LocalPassword As String Implements TrayInterface.LocalPassword
        Get
            Return My.Settings.LocalPassword
        End Get
        Set(value As String)
            My.Settings.LocalPassword = value
            My.Settings.Save()
            ' The value is not logged, only that it changed.
            hLog.LogNormal("LocalPassword has been changed.")
        End Set
    End Property

    Public Property Version As String Implements TrayInterface.Version
        Get
            Return My.Settings.Version
        End Get
        Set(value As String)
            My.Settings.Version = value
            My.Settings.Save()
            hLog.LogNormal("Version is set to " & value.ToString & ".")
        End Set
    End Property
    Public Property MitelTunnelIPAddress As String Implements TrayInterface.MitelTunnelIPAddress
        Get
            Return My.Settings.MitelTunnelIPAddress
        End Get
        Set(value As String)
            My.Settings.MitelTunnelIPAddress = value
            My.Settings.Save()
            hLog.LogNormal("MitelTunnelIPAddress is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property MitelTunnelPort As String Implements TrayInterface.MitelTunnelPort
        Get
            Return My.Settings.MitelTunnelPort
        End Get
        Set(value As String)
            ' The port is kept as a string and saved as given, with no parsing or range check
            ' here.
            My.Settings.MitelTunnelPort = value
            My.Settings.Save()
            hLog.LogNormal("MitelTunnelPort is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property MitelSRCIPAddress As String Implements TrayInterface.MitelSRCIPAddress
        Get
            Return My.Settings.MitelSRCIPAddress
        End Get
        Set(value As String)
            My.Settings.MitelSRCIPAddress = value
            My.Settings.Save()
            hLog.LogNormal("MitelSRCIPAddress is set to " & value.ToString & ".")
        End Set
    End Property

    Public Property MitelSRCPort As String Implements TrayInterface.MitelSRCPort
        Get
            Return My.Settings.MitelSRCPort
        End Get
        Set(value As String)
            ' The port is kept as a string and saved as given, with no parsing or range check
            ' here.
            My.Settings.MitelSRCPort = value
            My.Settings.Save()
            hLog.LogNormal("MitelSRCPort is set to " & value.ToString & ".")
        End Set
    End Property
#End Region

End Class
