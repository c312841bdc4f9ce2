Namespace ServiceTrayInterface

    ''' <summary>
    ''' What the service publishes at ipc://DaldaRo/SystemTrayRemoteObj for the tray app.
    ''' Implemented by SystemTrayServerClass in the service.
    ''' </summary>
    Public Interface TrayInterface

        Property UploadDomainName As String
        Property UploadUsername As String
        Property UploadPassword As String
        Property Location As String
        Property KeypadRecordDefaultEnabled As Boolean
        Property KeypadRecordOverlayToneOnPause As Boolean
        Property KeypadRecordStartResumeButton As String
        Property KeypadRecordPauseButton As String
        Property IncludeIncompleteCallsInTotal As Boolean
        Property UploadTimeStart As String
        Property UploadTimeStop As String
        Property LoggingPath As String
        Property LoggingDebug As Boolean
        Property LoggingRetentionDays As Integer
        Property WritePcapVoIP As Boolean
        Property WritePcapOther As Boolean
        Property ProxyServername As String
        Property ProxyPort As Integer
        Property ProxyAuthDomain As String
        Property ProxyAuthUsername As String
        Property ProxyAuthPassword As String
        Property LANRawRTP As Boolean
        Property LANPacketFilter As String
        Property ArchiveLocalPath As String
        Property ArchiveMaxSizeBytes As Long
        Property ConcurrentUploadThreads As Integer
        Property SIPRECUDPPort As String
        Property SIPRECTCPPort As String
        Property SIPRECEndpointIPAddress As String
        Property SIPRECTLSCertificatePfxFilename As String
        Property SIPRECTLSCertificatePfxPassword As String
        Property RemoteCaptureListJSON As String
        Property RemoteCapturePacketFilter As String
        Property NetsapiensEndpointListenURL As String
        Property NumberReplaceRegEx As KeyValuePair(Of String, String)()
        ReadOnly Property CallsCurrentlyRecording As Integer
        ReadOnly Property CallsToday As Integer
        ReadOnly Property UploadsPending As Integer
        ReadOnly Property UploadsIsPaused As Boolean
        Sub AcknowledgeAlarm(ByVal sName As String)
        Property RecordingDisabled As Boolean
        ReadOnly Property AdaptersAvailable As KeyValuePair(Of String, String)()
        Property AdapterNamesSelected As String()
        ReadOnly Property ServerVersion As String
        WriteOnly Property ForceUpload As Boolean
        Sub Reconfigure(ByVal bNeedsRemoveMitelIni As Boolean)
        Sub VerifyCredentials(ByVal sDomainName As String, ByVal sUsername As String, ByVal sPassword As String)
        ReadOnly Property NextActiveAlarm As AlarmClass
        Property SIPRECTLSPort As String
        Property ICPAddress As String
        Property OIGAddress As String
        Property IsAdvancedHandler As Boolean
        Property EventHandlerUrl As String
        Property ApplicationName As String
        Property ApplicationPassword As String
        Property CompanyName As String
        Property LocalPassword As String
        Property Version As String
        Property MitelTunnelIPAddress As String
        Property MitelTunnelPort As String
        Property MitelSRCIPAddress As String
        Property MitelSRCPort As String

        ''' <summary>
        ''' A copy of the service's highest-priority active alarm; it crosses the remoting
        ''' channel by value.
        ''' </summary>
        <Serializable()>
        Class AlarmClass
            Public Property DateTimeCreatedUTC As Date = Date.MinValue
            Public Property DateTimeSuspendedUntilUTC As Date? = Nothing
            Public Property Priority As Integer = 0
            Public Property Name As String = String.Empty
            Public Property Description As String = Nothing
            Public Property ClickActionURL As String = String.Empty
            Public Property ClickActionAcknowledgeDuration As TimeSpan? = Nothing
        End Class

        ''' <summary>
        ''' One remote capture server of the tray's list, kept by the service as JSON in
        ''' RemoteCaptureListJSON.
        ''' </summary>
        Class RemoteCapture
            Public Property RemoteCaptureServername As String
            Public Property RemoteCaptureUsername As String
            Public Property RemoteCaptureAuthPassword As String
            Public Property RemoteCaptureAuthPrivateKey As String

            Public Sub New()
            End Sub

            Public Sub New(ByVal sServername As String, ByVal sUsername As String, ByVal sAuthPassword As String, ByVal sAuthPrivateKey As String)
                RemoteCaptureServername = sServername
                RemoteCaptureUsername = sUsername
                RemoteCaptureAuthPassword = sAuthPassword
                RemoteCaptureAuthPrivateKey = sAuthPrivateKey
            End Sub
        End Class

    End Interface

End Namespace
